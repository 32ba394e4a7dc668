''' <summary>
''' Tests ReportClass's ledger, dashboard, stock and diamond reports on data built in company 10001.
''' Ledger groups, ledgers, books, bills and vouchers go in through the program's own classes, while
''' the diamond tables are filled with direct SQL. The constructor empties companies 10001-10099
''' first, so each test can expect exact sums and counts. Use switches CommonDAL's company for the
''' few entries made in 10002. Each expected number follows from the test's own entries; for
''' example, Entries gives a 210 purchase, 60 of it paid, and 40 received.
''' </summary>
Public Class ReportTests
    Private ReadOnly Tag As String = Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' B is the test company. A1 and J30 are the first and last days of the period the ledger
    ''' reports cover.
    ''' </summary>
    Private Const B As Integer = 10001, A1 As Date = #4/1/2021#, J30 As Date = #6/30/2021#

    ' Each test starts with no rows of companies 10001-10099 (orphan lines are never read).
    Public Sub New()
        Use(B)
        ' Each string ends with the column that holds the company or branch, so appending the
        ' BETWEEN range deletes those rows.
        For Each t As String In {"M_Trans WHERE COMPCODE", "M_Ledger WHERE COMPCODE", "M_Item WHERE Company_Id", "Branch_Stock WHERE Branch_Id",
                "Rough_Purchase WHERE Branch_Id", "Polish_Assortment WHERE Branch_Id"}
            CommonTests.Query("DELETE FROM " & t & " BETWEEN 10001 AND 10099")
        Next
        ' Assort_InOut rows are made without a company, in year 2091, and are cleared by that year
        ' instead.
        CommonTests.Query("DELETE FROM Assort_InOut WHERE YEAR(Assort_Date)=2091")
    End Sub

    Private Shared Sub Use(comp As Integer)
        CommonDAL.gCompId = comp : CommonDAL.gYearId = 1 : CommonDAL.gLogId = 1
    End Sub
    ' Row i of a DataTable or of a DataSet's table t; its columns as numbers.
    Private Shared Function R(x As Object, Optional i As Integer = 0, Optional t As Integer = 0) As DataRow
        ' x is an Object, so .Tables and .Rows are resolved at run time. That lets one helper take
        ' either a DataSet or a DataTable.
        Return If(TypeOf x Is DataSet, x.Tables(t), x).Rows(i)
    End Function
    Private Shared Function Nums(x As Object, ParamArray cols() As String) As Decimal()
        ' A DataRow is used as it is. Anything else gives its first row through R.
        Dim row = If(TypeOf x Is DataRow, x, R(x))
        Return cols.Select(Function(c) CDec(row(c))).ToArray()
    End Function

    Private Shared Function Group(name As String) As Integer
        Return CInt(New M_LedgerGroupMaster().Insert(New M_LedgerGroupMaster_Model With {.LedgerGroup_Name = name, .Company_Id = B, .Active = True}))
    End Function
    Private Function Ledger(name As String, Optional grp As Integer = 0, Optional op As Decimal = 0) As Integer
        Return CInt(New Acc_Ledger_Master().Insert(New Acc_Ledger_Master_Model With {.Account_Name = name & Tag, .Group_Id = grp,
            .Op_Balance = op, .DrCr = "Dr", .OpBalDate = A1, .AccLockDate = A1, .Active = True}))
    End Function
    Private Shared Function Book(type As String) As Integer
        ' The book's name and type are both the given text, in company 10001.
        Return CommonTests.NewId("INSERT INTO Book_Setting (Book_Name, Book_Type, COMPCODE) VALUES (@p0, @p0, 10001)", type)
    End Function
    ' A bill, due 30 days on, with one line of qty of the item where given.
    Private Shared Function Bill(bk As Integer, party As Integer, d As Date, net As Decimal, Optional item As Integer = 0, Optional qty As Decimal = 0, Optional broker As Integer = 0) As Integer
        Dim dt As New DataTable()
        ' 21 text columns, c0 to c20. The one line fills the first eight, with the item id second
        ' and qty eighth.
        For i As Integer = 0 To 20 : dt.Columns.Add("c" & i) : Next
        If item > 0 Then dt.Rows.Add(1, item, 0, 0, 0, "", 1, qty)
        Return CInt(New M_Trans().InsertM_Trans(New M_Trans_Model With {._BOOKVNO = bk, ._ACCODE = party, ._BROKACCODE1 = broker,
            ._EDATE = d, ._DUEDATE = d.AddDays(30), ._CHALDATE = d, ._CRDRDATE = d, ._ORDERDATE = d, ._AGAINSTDATE = d, ._TRNSDATE = d,
            ._ShipDate = d, ._GROSSAMT = net, ._NETAMT = net, ._Dt_Detail = dt}))
    End Function
    Private Shared Sub Voucher(pr As String, cash As Integer, party As Integer, d As Date, amt As Decimal, Optional bill As Integer = 0)
        Dim dt As New DataTable()
        For Each c As String In {"BILLVNO", "BILLNO", "AMOUNT"} : dt.Columns.Add(c) : Next
        ' With a bill id, the voucher carries one line setting its whole amount against that bill.
        If bill > 0 Then dt.Rows.Add(bill, "", amt)
        Call New Payment_Receipt().Insert(New Payment_Receipt_Model With {.PayRecType = pr, .EDATE = d, .CashBankCode = cash, .ACCODE = party, .AMOUNT = amt, ._Dt_Detail = dt})
    End Sub

    ' A purchase of 210 on 10 April, 60 of it paid on 15 May; 40 received on 1 June.
    Private Shared Sub Entries(party As Integer, bank As Integer, Optional broker As Integer = 0)
        ' Bill returns the bill's id, which becomes the bill the 60 payment is set against.
        Voucher("P", bank, party, #5/15/2021#, 60D, Bill(Book("PURCHASE"), party, #4/10/2021#, 210D, broker:=broker))
        Voucher("R", bank, party, #6/1/2021#, 40D)
    End Sub

    <Fact>
    Public Sub LedgerReportsGiveOpeningEntriesAndBalances()
        Dim banks = Group("Bank Accounts"), bank = Ledger("Bank", banks, 1000D), party = Ledger("Party", 0, 100D), broker = Ledger("Broker")
        Entries(party, bank, broker)
        Dim ds = ReportClass.Get_AccountLedgerReport(party, #5/1/2021#, J30)
        ' Party opens at 100 Dr, and the 210 April purchase makes 100 - 210 = -110 by 1 May. The
        ' 60 paid gives -50, then the 40 received gives -90.
        Assert.Equal({-110D, -90D}, {Nums(ds, "Opening")(0), Nums(R(ds, 1, 1), "Balance")(0)})
        ' The receipt alone, with the balance over all of the period's entries.
        Assert.Equal({40D, -90D}, Nums(R(ReportClass.Get_AccountLedgerOpening("Party" & Tag, "R", A1, J30), 0, 1), "Credit", "Balance"))
        Assert.Equal({60D}, Nums(ReportClass.Get_LedgerMonthlyDetail(party, #5/1/2021#, #5/31/2021#), "Debit"))
        Dim cash = ReportClass.Get_CashBankSummary(A1, J30, "10001").Select("Account_id=" & bank)(0)
        ' The bank opens at 1000, takes in the 40 receipt and pays out 60: 1000 + 40 - 60 = 980.
        Assert.Equal({1000D, 40D, 60D, 980D}, Nums(cash, "Opening", "Debit", "Credit", "Closing"))
        Assert.Equal({980D}, Nums(R(ReportClass.Get_CashBankDetail(bank, A1, J30), 1), "Balance"))
        Assert.Equal({980D}, Nums(ReportClass.Get_LedgerSummaryBalance(banks.ToString(), "10001"), "Closing"))
        ' Pending is 210 - 60 = 150. Days runs from 10 May 2021, the bill's due date 30 days after
        ' 10 April, up to today.
        Assert.Equal({150D, (Today - #5/10/2021#).Days}, Nums(ReportClass.Get_PartyInterestReport("PURCHASE", "10001"), "Pending", "Days"))
        ' The 60 paid in May is credited to the broker named on the bill.
        Assert.Equal({60D}, Nums(ReportClass.Get_BrokerPaymentReport("2021-05-01", "2021-05-31", broker.ToString(), "10001"), "Paid"))
        Use(10002) : Ledger("Loose")
        ' Company 10002 has only a ledger with no entries and no bank group, so its cash/bank
        ' summary is empty.
        Assert.Equal(0, ReportClass.Get_CashBankSummary(A1, J30, "10002").Rows.Count)
    End Sub

    <Fact>
    Public Sub SalesAndPaymentDashboardsTotalTheBills()
        Dim sale = Book("SALE"), party = Ledger("Cust"), bank = Ledger("Bk")
        Dim s1 = Bill(sale, party, #5/10/2021#, 315D)
        Bill(Book("PURCHASE"), party, #5/11/2021#, 99D)
        Bill(sale, party, Today, 50D)
        Voucher("R", bank, party, #6/1/2021#, 100D, s1)
        Dim ds = ReportClass.Get_SalesInfoDashboardData("10001", #1/1/2021#, #12/31/2021#)
        ' Only s1 counts: the purchase is in another book type, and the bill dated Today is
        ' expected to fall outside 2021.
        Assert.Equal({1D, 315D, party}, Nums(ds, "Bills", "Net").Concat(Nums(R(ds, 0, 1), "Party_Id")))
        Assert.Equal({s1}, Nums(ReportClass.Get_PartyWiseSalesInfoDashboardData(B, #1/1/2021#, #12/31/2021#, party), "VNO"))
        ' YTD rows are keyed by "yyyy-MM". The current month holds only the 50 bill.
        Assert.Equal(50D, CDec(ReportClass.Get_SaleYTDData("10001").Tables(0).Select("Month='" & Today.ToString("yyyy-MM") & "'")(0)("Net")))
        Dim due = ReportClass.Get_PaymentInfoDashboardData("10001", #6/10/2021#)
        Assert.Equal("SALE PURCHASE", R(due)("Kind") & " " & R(due, 1)("Kind"))
        ' The sale row comes first: 315 - 100 received = 215. The purchase follows with its 99
        ' unpaid.
        Assert.Equal({215D, 99D}, Nums(due, "Pending").Concat(Nums(R(due, 1), "Pending")))
    End Sub

    <Fact>
    Public Sub ItemStockDashboardsCountPurchasesInAndSalesOut()
        Dim item = CInt(New M_Item().Insert(New M_Item_Model With {.Item_Name = "Cloth" & Tag, .Opn_Bal = 50}))
        Bill(Book("PURCHASE"), 0, #4/10/2021#, 0D, item, 20D)
        Bill(Book("SALE"), 0, #5/10/2021#, 0D, item, 5D)
        ' Opening 50 + 20 in - 5 out = 65.
        Assert.Equal({50D, 20D, 5D, 65D}, Nums(ReportClass.Get_StockDashboardData("10001"), "Opening", "Inward", "Outward", "Closing"))
        Assert.Equal({65D}, Nums(ReportClass.Get_StockSUmmaryDashboardData("10001"), "Closing"))
        Dim g = ReportClass.Get_StockDashboardGraphData(B, "Month")
        Assert.Equal({20D, 5D}, {Nums(g, "Inward")(0), Nums(R(g, 1), "Outward")(0)})
    End Sub

    <Fact>
    Public Sub DiamondReportsAndRoughStockDashboardsReadTheirTables()
        CommonTests.Query("INSERT INTO Assort_InOut (Assort_Date, In_Out, Carat) VALUES ('2091-03-01','IN',5), ('2091-03-01','OUT',2), ('2091-03-02','IN',1.5)")
        Dim a = ReportClass.Get_DailyAssortInOutCts(#3/1/2091#, #3/1/2091#)
        ' Only 1 March is in range, giving 5 in, 2 out and one row. The 1.5 on 2 March is left
        ' out.
        Assert.Equal({5D, 2D, 1D}, Nums(a, "In_Cts", "Out_Cts").Append(a.Rows.Count))
        Dim rp = CommonTests.NewId("INSERT INTO Rough_Purchase (Branch_Id, Purchase_Date, Lot_No, Pcs, Carat) VALUES (10001, '2021-03-01', @p0, 10, 20)", Tag)
        Dim iss = CommonTests.NewId("INSERT INTO Rough_Mfg_Issue (Rough_Purchase_Id, Issue_Date, Pcs, Carat) VALUES (@p0, '2021-04-01', 4, 8.5)", rp)
        ' 10 pcs / 20 ct purchased, less 4 pcs / 8.5 ct issued, gives 6 and 11.5.
        Assert.Equal({6D, 11.5D}, Nums(ReportClass.Get_RoughStockDashboardData("10001"), "Stock_Pcs", "Stock_Carat"))
        Assert.Equal({20D, 8.5D}, Nums(ReportClass.Get_RoughStockDashboardGraphData(B, "Year"), "Purchased_Carat", "Issued_Carat"))
        Assert.Equal(Tag, R(ReportClass.Get_RoughPurchase_Report(rp))("Lot_No"))
        Assert.Equal({iss}, Nums(R(ReportClass.Get_RoughPurchase_WithSubReport(rp), 0, 1), "IssueDetail_Id"))
        Assert.Equal(Tag, R(ReportClass.Get_RoughPurchase_MfgIssueReport(iss))("Lot_No"))
        CommonTests.Query("INSERT INTO Branch_Stock (Branch_Id, Entry_Date, In_Out, Is_MixStock, Shape_Id, Clarity_Id, Size_Id, Carat) VALUES (10001,'2021-03-01','IN',0,1,1,1,10)," &
          "(10001,'2021-03-02','OUT',0,1,1,1,3), (10001,'2021-03-02','IN',0,2,1,1,4), (10001,'2021-03-02','IN',1,1,1,1,50), (10002,'2021-03-02','IN',0,1,1,1,70)")
        Dim s = ReportClass.Get_BranchWise_Stock_InOut_GetSummary(B, #3/2/2021#, #3/31/2021#, False, "", "", "")
        ' From 2 March the summary is one row. The opening is 10 from 1 March, 4 comes in, 3 goes
        ' out, and the closing is 10 + 4 - 3 = 11. The mixed-stock 50 and branch 10002's 70 are
        ' not counted.
        Assert.Equal({1D, 10D, 4D, 3D, 11D}, {CDec(s.Rows.Count)}.Concat(Nums(s, "Opening_Carat", "In_Carat", "Out_Carat", "Closing_Carat")))
        Assert.Equal({3D}, Nums(ReportClass.Get_BranchWise_Stock_InOut_GetDetail(B, "OUT", #3/1/2021#, #3/31/2021#, #3/2/2021#, False, "", "", ""), "Carat"))
        ' With "1" as the first filter the closing is 7, which is 10 - 3 without shape 2's 4.
        Assert.Equal({7D}, Nums(ReportClass.Get_BranchWise_DiamondSummary(B, #3/2/2021#, #3/31/2021#, False, "1", "", ""), "Closing_Carat"))
        Assert.Equal(2, ReportClass.Get_BranchWise_DiamondDetail(B, #3/2/2021#, False, "", "", "").Rows.Count)
        CommonTests.Query("INSERT INTO Polish_Assortment (Lot_Id, Branch_Id, Assort_Date, Pcs, Carat, Rate) VALUES (@p0,10001,'2021-03-01',3,1.5,200), (@p0,10001,'2021-03-09',2,0.5,100)", rp)
        ' Carat is 1.5 + 0.5 = 2. Amount is 1.5 × 200 + 0.5 × 100 = 350.
        Assert.Equal({2D, 350D}, Nums(ReportClass.Get_PolishAssortmentLotDetail("03/01/2021", "03/31/2021", "10001"), "Carat", "Amount"))
        ' A date string the server cannot convert makes it throw. SQL Server error 241 is a failed
        ' date/time conversion from a string.
        Assert.Equal(241, Assert.Throws(Of SqlException)(Function() ReportClass.Get_PolishAssortmentLotDetail("03/01/2021", "31-31-2021", "10001")).Number)
        Assert.Equal({24D}, Nums(ReportClass.Get_PolishAssortmentData(rp.ToString(), 80, 1000), "Amount"))
    End Sub

    <Fact>
    Public Sub DatesAndBranchesLeaveEntriesOutAndMonthsAddUpToTheSummary()
        Dim grp = Group("Sundry Debtors"), party = Ledger("Deb", grp, 100D), bank = Ledger("Cash"), sale = Book("SALE")
        Bill(sale, party, #3/31/2021#, 40D)
        Entries(party, bank)
        Bill(sale, party, #7/1/2021#, 70D)
        Use(10002) : Bill(sale, party, #5/1/2021#, 500D) : Voucher("P", bank, party, #5/2/2021#, 1000D) : Use(B)
        ' The group opens at 100 + the 40 sale of 31 March = 140. In the period, debits are the 60
        ' payment and credits are 210 + 40 = 250, so the closing is 140 + 60 - 250 = -50. The 1
        ' July sale falls after J30.
        Assert.Equal({140D, 60D, 250D, -50D}, Nums(ReportClass.Get_AccountLedgerSummaryReport("10001", grp.ToString(), A1, J30), "Opening", "Debit", "Credit", "Closing"))
        Dim both = Nums(ReportClass.Get_AccountLedgerSummaryReport("10001,10002", grp.ToString(), A1, J30), "Debit", "Credit", "Closing")
        Dim m = ReportClass.Get_LedgerMonthlySummary(party, A1, J30).Tables(0)
        ' Adding company 10002 brings the 500 sale and the 1000 payment: debits 60 + 500 + 1000 =
        ' 1560, credits 250, closing 140 + 1560 - 250 = 1450.
        Assert.Equal({1560D, 250D, 1450D}, both)
        ' The monthly rows add up to the same debits and credits, and the last month's closing
        ' matches the summary's closing.
        Assert.Equal(both, {m.Compute("SUM(Debit)", ""), m.Compute("SUM(Credit)", ""), m.Rows(m.Rows.Count - 1)("Closing")}.Select(Function(x) CDec(x)))
        ' In 2021, company 10001 has two sale bills (31 March and 1 July). April to June has none,
        ' and adding 10002 brings its 1 May bill.
        Assert.Equal({2D, 0D, 1D}, {ReportClass.Get_SalesInfoDashboardData("10001", #1/1/2021#, #12/31/2021#), ReportClass.Get_SalesInfoDashboardData("10001", A1, J30),
            ReportClass.Get_SalesInfoDashboardData("10001,10002", A1, J30)}.Select(Function(x) Nums(x, "Bills")(0)))
    End Sub
End Class
