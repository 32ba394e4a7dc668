''' <summary>
''' Exercises M_Trans's accounting, stock and GST reports against a small set of entries whose
''' totals can be worked out by hand. The constructor clears companies 9001 and 9002 and points the
''' shared CommonDAL session at 9001. It then posts the entries through InsertM_Trans and
''' Payment_Receipt.Insert, via Bill and Voucher. xUnit builds a new instance for every test, so
''' each test starts from that same data. Ledger, Bill and Voucher take explicit books, parties and
''' companies, so a test can add entries, including under 9002, before reading a report, and Row
''' looks up a report line by key.
''' </summary>
Public Class TransReportTests
    Private Const Comp As Integer = 9001, Other As Integer = 9002
    Private ReadOnly Party, Supplier, Cash, Bank, Rent, SaleBook, PurBook, Item, SaleVno As Integer

    ' Company 9001 afresh: ledgers in default groups, a SALE and a PURCHASE book, an item with 10 in opening stock; then
    ' a purchase of 100 at 10 (April), a sale of 60 at 20 (May) and one of 5 (July), a receipt of 500 against the May
    ' sale into the bank and 200 rent paid in cash.
    Public Sub New()
        ' Posted entries take their company and year from these session fields, as the 9002 tests
        ' show, so they are set before anything is inserted; the year id reuses the company
        ' number.
        CommonDAL.gCompId = Comp : CommonDAL.gYearId = Comp : CommonDAL.gLogId = 1
        ' Details are deleted first because D_Trans and D_Ledger are reached only through a join
        ' to their masters, which would find nothing once M_Trans or M_Ledger were gone. Both
        ' companies are cleared because some tests post under 9002.
        CommonTests.Execute("DELETE d FROM D_Trans d JOIN M_Trans t ON t.VNO = d.TRANVNO WHERE t.COMPCODE IN (9001, 9002);
              DELETE d FROM D_Ledger d JOIN M_Ledger l ON l.V_id = d.V_id WHERE l.COMPCODE IN (9001, 9002);
              DELETE FROM M_Trans WHERE COMPCODE IN (9001, 9002); DELETE FROM M_Ledger WHERE COMPCODE IN (9001, 9002);
              DELETE FROM Acc_Ledger_Master WHERE Comp_Id IN (9001, 9002); DELETE FROM M_LedgerGroupMaster WHERE Company_Id IN (9001, 9002);
              DELETE FROM Book_Setting WHERE COMPCODE IN (9001, 9002); DELETE FROM M_Item WHERE Company_Id IN (9001, 9002)")
        ' Party's GSTIN goes with the May sale being summarised as B2B; Supplier's is the one the
        ' GSTR-2 test supplies.
        Party = Ledger("Party", "Sundry Debtors", "24AAAAA0000A1Z5") : Supplier = Ledger("Supplier", "Sundry Creditors", "24BBBBB0000B1Z5")
        Cash = Ledger("Cash", "Cash-in-Hand") : Bank = Ledger("Bank", "Bank Accounts") : Rent = Ledger("Rent", "Indirect Expenses")
        SaleBook = CommonTests.NewId("INSERT INTO Book_Setting (Book_Name, Book_Type, COMPCODE) VALUES ('Sales', 'SALE', @p0)", Comp)
        PurBook = CommonTests.NewId("INSERT INTO Book_Setting (Book_Name, Book_Type, COMPCODE) VALUES ('Purchases', 'PURCHASE', @p0)", Comp)
        ' Opening stock of 10 at 5 gives the 50 of opening stock, and first-in first-out valuation
        ' uses these units up first.
        Item = CommonTests.NewId("INSERT INTO M_Item (Item_Name, HSN_No, Opn_Bal, Opn_Rate, Company_Id) VALUES ('Cloth', '5208', 10, 5, @p0)", Comp)
        ' Purchase: 100 × 10 = 1000 taxable plus 5% GST of 50 (CGST 25, SGST 25), net 1050, bill
        ' number B100.
        Trans(PurBook, Supplier, #4/10/2024#, 100, 10)
        ' May sale: 60 × 20 = 1200 plus 60 GST, net 1260, bill B60; its VNO is kept for the
        ' receipt and outstanding checks.
        SaleVno = Trans(SaleBook, Party, #5/5/2024#, 60, 20)
        ' The July sale of 100 taxable lies after the 30 June cut-off most tests use.
        Trans(SaleBook, Party, #7/1/2024#, 5, 20)
        ' The receipt of 500 into Bank against the May sale leaves Party owing 1260 − 500 = 760.
        Voucher("R", Bank, Party, 500, #5/20/2024#, SaleVno)
        Voucher("P", Cash, Rent, 200, #5/25/2024#)
    End Sub

    ''' <summary>
    ''' Adds a new group row for every ledger, even when the group name repeats, so each ledger's
    ''' group holds only that ledger; the group filter in the ledger test relies on this.
    ''' </summary>
    Private Shared Function Ledger(name As String, group As String, Optional gstin As String = "", Optional comp As Integer = Comp) As Integer
        Dim g As Integer = CommonTests.NewId("INSERT INTO M_LedgerGroupMaster (LedgerGroup_Name, Company_Id, Active) VALUES (@p0, @p1, 1)", group, comp)
        Return CommonTests.NewId("INSERT INTO Acc_Ledger_Master (Account_Name, Group_Id, Comp_Id, GST_TIN_NO) VALUES (@p0, @p1, @p2, @p3)", name, g, comp, gstin)
    End Function

    ' A bill of one line of Item with 5% GST split into CGST and SGST.
    Private Function Trans(book As Integer, party As Integer, d As Date, qty As Decimal, rate As Decimal) As Integer
        Return Bill(book, party, d, False, Item, qty, rate, 5D)
    End Function

    ' A bill of lines (item, qty, rate, GST %), its GST as IGST when igst, else split into CGST and SGST.
    Private Shared Function Bill(book As Integer, party As Integer, d As Date, igst As Boolean, ParamArray l() As Decimal) As Integer
        ' Columns are left untyped, so DataTable stores each value as text.
        Dim lines As New DataTable()
        For Each c In "SRNO QUALVNO COLOVNO DESIGNVNO SIZEVNO BARCODE PCS QTY RATE GROSSRATE AMOUNT GSTP CGST SGST IGST CESS REMARK1 REMARK2 REMARK3 REMARK4 AGDVNO".Split(" "c)
            lines.Columns.Add(c)
        Next
        Dim gross, tax As Decimal
        ' Each line takes four values: item, quantity, rate and GST percent. For example, (Item,
        ' 60, 20, 5) gives an amount of 1200 and tax of 60, split 30 CGST and 30 SGST, or all 60
        ' as IGST when igst is set.
        For i As Integer = 0 To l.Length - 1 Step 4
            Dim amt As Decimal = l(i + 1) * l(i + 2), t As Decimal = amt * l(i + 3) / 100
            ' Lines are numbered from 1 (i \ 4 + 1) and all carry colour 1, while opening stock
            ' has none; the quality-colour-size stock print splits them on this.
            lines.Rows.Add(i \ 4 + 1, l(i), 1, 0, 0, "", 1, l(i + 1), l(i + 2), l(i + 2), amt, l(i + 3), If(igst, 0, t / 2), If(igst, 0, t / 2), If(igst, t, 0), 0, "", "", "", "", 0)
            gross += amt : tax += t
        Next
        Dim q As New DataTable()
        q.Columns.Add("SRNO") : q.Columns.Add("TAKANO") : q.Columns.Add("PCS") : q.Columns.Add("QTY")
        ' The bill number is B followed by the first line's quantity, e.g. B60 for the May sale,
        ' and the net amount is gross plus tax.
        Return CInt(New M_Trans().InsertM_Trans(New M_Trans_Model With {._BOOKVNO = book, ._ACCODE = party, ._BILLNO = "B" & l(1),
            ._EDATE = d, ._DUEDATE = d, ._CHALDATE = d, ._CRDRDATE = d, ._ORDERDATE = d, ._AGAINSTDATE = d, ._TRNSDATE = d, ._ShipDate = d,
            ._GROSSAMT = gross, ._TCGST = If(igst, 0, tax / 2), ._TSGST = If(igst, 0, tax / 2), ._TIGST = If(igst, tax, 0),
            ._NETAMT = gross + tax, ._Dt_Detail = lines, ._Dt_Qnty_Detail = q}))
    End Function

    Private Shared Sub Voucher(type As String, cashBank As Integer, acc As Integer, amt As Decimal, d As Date, ParamArray bills() As Integer)
        Dim dt As New DataTable()
        dt.Columns.Add("BILLVNO", GetType(Integer)) : dt.Columns.Add("BILLNO") : dt.Columns.Add("AMOUNT", GetType(Decimal))
        ' Each listed bill gets the full amount under the number B60, the May sale's; with no
        ' bills, as for the rent payment, the table stays empty.
        For Each b In bills : dt.Rows.Add(b, "B60", amt) : Next
        Call New Payment_Receipt().Insert(New Payment_Receipt_Model With {.PayRecType = type, .EDATE = d, .CashBankCode = cashBank,
            .ACCODE = acc, .AMOUNT = amt, .ChequeNo = "", .BankName = "", .Remark1 = "", .Remark2 = "", .Remark3 = "", .V_NO = 1, ._Dt_Detail = dt})
    End Sub

    Private Shared Function Row(t As DataTable, col As String, v As Object) As DataRow
        ' Builds a filter such as Account_id=-N for a negated book id; indexing the first match
        ' throws when nothing matches.
        Return t.Select(col & "=" & v)(0)
    End Function

    <Fact>
    Public Sub ProfitAndLossAndBalanceSheetBalance()
        ' Sales is keyed by the negated sales book id. Income is 1200 sales plus 500 closing
        ' stock: of 110 units, the 60 sold take the 10 opening units first and then 50 bought,
        ' leaving 50 at 10. Expense is 50 opening stock + 1000 purchases + 200 rent = 1250, so the
        ' profit is 450.
        Dim pl As DataSet = M_Trans.GET_PL_REPORT(Comp, "", "", 0, "2024-06-30", 0, "2024-04-01")
        Assert.Equal(1200D, CDec(Row(pl.Tables(0), "Account_id", -SaleBook)("Amount")))
        Assert.Equal({1700D, 1250D, 450D}, {"Income", "Expense", "NetProfit"}.Select(Function(c) CDec(pl.Tables(1).Rows(0)(c))))
        ' Assets of 1810 are Party 760, Bank 500, closing stock 500 and input GST 50; Cash, in
        ' credit after paying rent, sits on the liabilities side.
        Dim bs As DataSet = M_Trans.GET_BALANCESHEET_REPORT_PRINT(Comp, "", "", 0, "2024-06-30", 0)
        Assert.Equal("Assets", Row(bs.Tables(0), "Account_id", Party)("Side"))
        Assert.Equal(760D, CDec(Row(bs.Tables(0), "Account_id", Party)("Amount")))
        Assert.Equal("Liabilities", Row(bs.Tables(0), "Account_id", Cash)("Side"))
        Assert.Equal({1810D, 1810D}, {"Assets", "Liabilities"}.Select(Function(c) CDec(bs.Tables(1).Rows(0)(c))))
    End Sub

    ' Company Other: Cotton 10 in opening at 50, Silk none; bought Cotton 100 at 40 with Silk 50 at 100 (5% and 12% GST),
    ' then Cotton 40 at 45; sold Cotton 30 at 60 with Silk 20 at 150, Cotton 20 at 70 (IGST), Silk 10 at 160; rent 1000 paid.
    <Fact>
    Public Sub ProfitIsReckonedAtTaxableValueWithStockFirstInFirstOut()
        ' Posting under 9002 keeps the constructor's 9001 data out of these figures.
        CommonDAL.gCompId = Other : CommonDAL.gYearId = Other
        Dim cust As Integer = Ledger("Customer", "Sundry Debtors", comp:=Other), supp As Integer = Ledger("Supplier", "Sundry Creditors", comp:=Other)
        Dim cotton As Integer = CommonTests.NewId("INSERT INTO M_Item (Item_Name, Opn_Bal, Opn_Rate, Company_Id) VALUES ('Cotton', 10, 50, @p0)", Other)
        Dim silk As Integer = CommonTests.NewId("INSERT INTO M_Item (Item_Name, Company_Id) VALUES ('Silk', @p0)", Other)
        Dim sale As Integer = CommonTests.NewId("INSERT INTO Book_Setting (Book_Name, Book_Type, COMPCODE) VALUES ('Sales', 'SALE', @p0)", Other)
        Dim pur As Integer = CommonTests.NewId("INSERT INTO Book_Setting (Book_Name, Book_Type, COMPCODE) VALUES ('Purchases', 'PURCHASE', @p0)", Other)
        ' Purchases come to 9000 + 1800 = 10800 taxable, with input GST of 200 + 600 + 90 = 890.
        ' Sales come to 4800 + 1400 + 1600 = 7800, with output GST of 90 + 360 + 70 + 192 = 712,
        ' including the IGST bill.
        Bill(pur, supp, #4/5/2024#, False, cotton, 100, 40, 5, silk, 50, 100, 12)
        Bill(pur, supp, #4/20/2024#, False, cotton, 40, 45, 5)
        Bill(sale, cust, #5/5/2024#, False, cotton, 30, 60, 5, silk, 20, 150, 12)
        Bill(sale, cust, #5/10/2024#, True, cotton, 20, 70, 5)
        Bill(sale, cust, #5/15/2024#, False, silk, 10, 160, 12)
        Voucher("P", Ledger("Cash", "Cash-in-Hand", comp:=Other), Ledger("Rent", "Indirect Expenses", comp:=Other), 1000, #5/25/2024#)
        ' Stock is first-in first-out per item. Cotton's 50 sold use the 10 opening units and 40
        ' from the lot at 40, leaving 60 at 40 and 40 at 45 (4200). Silk keeps 20 at 100 (2000),
        ' so closing stock is 6200. Income is 7800 + 6200 = 14000, against expense of 500 + 10800
        ' + 1000 = 12300.
        Dim pl As DataSet = M_Trans.GET_PL_REPORT(Other, "", "", 0, "2024-06-30", 0, "2024-04-01")
        Assert.Equal({7800D, 10800D, 500D, 6200D}, {"Sales", "Purchases", "Opening Stock", "Closing Stock"}.Select(Function(n) CDec(pl.Tables(0).Select("Account_Name='" & n & "'")(0)("Amount"))))
        Assert.Equal({14000D, 12300D, 1700D}, {"Income", "Expense", "NetProfit"}.Select(Function(c) CDec(pl.Tables(1).Rows(0)(c))))
        ' The ledgers add 5250 + 1470 + 1792 = 8512 to assets and 11690 + 1000 to liabilities.
        ' With the rows checked here, that leaves liabilities 500 short of 15602, the same as the
        ' opening stock value of 10 × 50.
        Dim bs As DataSet = M_Trans.GET_BALANCESHEET_REPORT(Other, "", "", 0, "2024-06-30", 0)
        Assert.Equal({"Assets:Closing Stock:6200.00", "Assets:Input GST:890.00", "Liabilities:Net Profit:1700.00", "Liabilities:Output GST:712.00"},
            bs.Tables(0).Select("Account_id=0 AND Account_Name<>'Difference in Opening Balances'", "Side, Account_Name").Select(Function(r) r("Side") & ":" & r("Account_Name") & ":" & r("Amount")))
        Assert.Equal({15602D, 15602D}, {"Assets", "Liabilities"}.Select(Function(c) CDec(bs.Tables(1).Rows(0)(c))))
    End Sub

    <Fact>
    Public Sub LedgerDayBookAndTrialBalanceShowTheEntries()
        ' The condition is appended to the query as SQL text. In May and June, Party shows the
        ' sale as a 1260 debit and the receipt as a 500 credit, closing at 760.
        Dim ds As DataSet = M_Trans.GET_LEDGER_PRINT_REPORT(" AND Account_id=" & Party, "2024-05-01", "2024-06-30")
        Assert.Equal(760D, CDec(ds.Tables(0).Rows(0)("Closing")))
        Assert.Equal({"Sales:1260.00:0.00", "Bank:0.00:500.00"}, ds.Tables(1).Rows.Cast(Of DataRow)().Select(Function(r) r("Particulars") & ":" & r("Dr") & ":" & r("Cr")))
        ' Only the receipt falls on 20 May; its Bank side comes before Party.
        Dim day As DataTable = M_Trans.GET_DAYBOOK_REPORT("2024-05-20")
        Assert.Equal({Bank, Party}, day.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("Account_id"))))
        Dim tb As DataTable = M_Trans.GET_TRIAL_BAL_PRINT_REPORT("", "2024-04-01", "2024-06-30").Tables(0)
        Assert.Equal(CDec(tb.Compute("SUM(Debit)", "")), CDec(tb.Compute("SUM(Credit)", "")))
        ' Cash closes at −200 because the rent payment is its only entry.
        Assert.Equal(-200D, CDec(Row(M_Trans.GET_LEDGER_REPORT(Comp, "", "", "", 0, 0, "2024-04-01", "2024-06-30", 0), "Account_id", Cash)("Closing")))
        ' Since Ledger gives each ledger its own group, filtering by Party's group id leaves Party
        ' alone.
        Dim debtors As Integer = CInt(CommonTests.Query("SELECT Group_Id FROM Acc_Ledger_Master WHERE Account_id=@p0", Party).Rows(0)(0))
        Assert.Equal({Party}, M_Trans.GET_LEDGER_REPORT(Comp, "", "", "", 0, debtors, "2024-04-01", "2024-06-30", 0).Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("Account_id"))))
    End Sub

    <Fact>
    Public Sub PartysOutstandingAndCollection()
        ' The fourth date is the day pending is reckoned at. By 30 June the receipt leaves 760; on
        ' 19 May, before the receipt, the whole 1260 is pending.
        Dim os As DataSet = M_Trans.GET_OUTSTANDING_REPORT(CStr(Party), "2024-04-01", "2024-06-30", "2024-06-30", "", "", 0, 0, "2024-06-30")
        Assert.Equal(SaleVno, CInt(os.Tables(0).Rows(0)("VNO")))
        Assert.Equal(760D, CDec(os.Tables(1).Rows(0)("Pending")))
        Assert.Equal(1260D, CDec(M_Trans.GET_OUTSTANDING_REPORT(CStr(Party), "2024-04-01", "2024-06-30", "2024-05-19", "", "", 0, 0, "2024-06-30").Tables(1).Rows(0)("Pending")))
        Dim col As DataTable = M_Trans.GET_COLLECTION_REPORT(CStr(Party), "2024-05-01", "2024-05-31").Tables(0)
        Assert.Equal(500D, CDec(col.Rows(0)("BillAmount")))
        Assert.Equal(SaleVno, CInt(col.Rows(0)("BILLVNO")))
    End Sub

    <Fact>
    Public Sub ItemsClosingStock()
        ' To 30 June the item has 10 opening + 100 bought = 110 in, 60 out and 50 left; the July
        ' sale is not yet counted.
        Dim st As DataRow = M_Trans.GET_STOCK_REPORT(Item, "2024-06-30").Rows(0)
        Assert.Equal({110D, 60D, 50D}, {"InQty", "OutQty", "Closing"}.Select(Function(c) CDec(st(c))))
        Assert.Equal(50D, CDec(M_Trans.GET_LEDGERSTOCK_REPORT(Item, Comp, "", "2024-06-30", "2024-05-01").Rows(0)("Balance")))
    End Sub

    <Fact>
    Public Sub MonthsGstReturns()
        Dim r1 As DataRow = M_Trans.GET_GSTR1SUMMARY_REPORT(Comp, "2024-05-01", "2024-05-31").Rows(0)
        Assert.Equal({"B2B", "1200.00", "30.00"}, {"Kind", "Taxable", "CGST"}.Select(Function(c) r1(c).ToString()))
        ' The first table holds the May sale's SGST of 30, with July outside, and the second holds
        ' the April purchase's SGST of 25.
        Dim b3 As DataSet = M_Trans.GET_GSTR3B_EXCEL(Comp, "2024-04-01", "2024-06-30")
        Assert.Equal(30D, CDec(b3.Tables(0).Rows(0)("SGST")))
        Assert.Equal(25D, CDec(b3.Tables(1).Rows(0)("SGST")))
        ' A supplier return row for purchase B100, whose taxable value of 1010 and total of 1060
        ' are each 10 above the books' 1000 and 1050.
        Dim d As New DataTable()
        For Each c In "RMONTH RYEAR GST_NO Invoice_No Invoice_Date TaxValue SGST CGST IGST CESS VALUE".Split(" "c) : d.Columns.Add(c) : Next
        d.Rows.Add(4, 2024, "24BBBBB0000B1Z5", "B100", "2024-04-10", 1010, 25, 25, 0, 0, 1060)
        ' With 5 as the number after the table, the difference of 10 gives Mismatch; with 20 it
        ' gives Matched.
        Assert.Equal("Mismatch", M_Trans.GET_GSTR2DETAIL_REPORT(Comp, 4, 2024, 4, 2024, d, 5, 0).Rows(0)("Status"))
        Assert.Equal("Matched", M_Trans.GET_GSTR2DETAIL_REPORT(Comp, 4, 2024, 4, 2024, d, 20, 0).Rows(0)("Status"))
    End Sub

    <Fact>
    Public Sub DatesOutsideTheRangeAreLeftOut()
        ' Moving the last date to 1 May leaves income and expense as they were, so April's
        ' purchase still counts; only the 30 June end drops the July sale.
        Dim pl As DataRow = M_Trans.GET_PL_REPORT(Comp, "", "", 0, "2024-06-30", 0, "2024-05-01").Tables(1).Rows(0)
        Assert.Equal({1700D, 1250D}, {"Income", "Expense"}.Select(Function(c) CDec(pl(c))))
        Assert.Equal(0, M_Trans.GET_GSTR1SUMMARY_REPORT(Comp, "2024-06-01", "2024-06-30").Rows.Count)
        ' By 31 July the July sale of 5 has brought stock down to 45.
        Assert.Equal(45D, CDec(M_Trans.GET_STOCK_REPORT(Item, "2024-07-31").Rows(0)("Closing")))
        Assert.Equal(50D, CDec(M_Trans.GET_STOCK_REPORT(Item, "2024-06-30").Rows(0)("Closing")))
        ' From 10 May, the 5 May sale moves into the opening balance of 1260, leaving the receipt
        ' as the only entry.
        Dim led As DataSet = M_Trans.GET_LEDGER_PRINT_REPORT(" AND Account_id=" & Party, "2024-05-10", "2024-06-30")
        Assert.Equal({1260D, 0D, 500D, 760D}, {"Opening", "Debit", "Credit", "Closing"}.Select(Function(c) CDec(led.Tables(0).Rows(0)(c))))
        Assert.Equal(1, led.Tables(1).Rows.Count)
    End Sub

    <Fact>
    Public Sub AnotherCompanysEntriesAreLeftOut()
        ' A sale of 7 × 20 = 140 taxable is posted under 9002 using 9001's party and item;
        ' switching back then reads as 9001.
        CommonDAL.gCompId = Other
        Dim book As Integer = CommonTests.NewId("INSERT INTO Book_Setting (Book_Name, Book_Type, COMPCODE) VALUES ('Other', 'SALE', @p0)", Other)
        Trans(book, Party, #5/6/2024#, 7, 20)
        CommonDAL.gCompId = Comp
        ' None of 9001's figures move, while 9002's GSTR-1 summary holds exactly the 140.
        Assert.Equal(1700D, CDec(M_Trans.GET_PL_REPORT(Comp, "", "", 0, "2024-06-30", 0, "2024-04-01").Tables(1).Rows(0)("Income")))
        Assert.Equal(760D, CDec(Row(M_Trans.GET_TRIAL_BAL_PRINT_REPORT("", "2024-04-01", "2024-06-30").Tables(0), "Account_id", Party)("Closing")))
        Assert.Equal(50D, CDec(M_Trans.GET_STOCK_REPORT(Item, "2024-06-30").Rows(0)("Closing")))
        Assert.Equal(1200D, CDec(M_Trans.GET_GSTR1SUMMARY_REPORT(Comp, "2024-05-01", "2024-05-31").Rows(0)("Taxable")))
        Assert.Equal(140D, CDec(M_Trans.GET_GSTR1SUMMARY_REPORT(Other, "2024-05-01", "2024-05-31").Rows(0)("Taxable")))
    End Sub

    <Fact>
    Public Sub EachKindOfStockPrintReachesItsOwnProcedure()
        Dim kinds As String() = {"STOCK FIFO SYSTEM", "STOCK FIFO SYSTEM (QUALITY+COLOR+SIZE)", "LEDGER STOCK", "PARTYWISE LEDGER STOCK", Nothing}
        Dim sets As DataTable() = kinds.Select(Function(k) M_Trans.GET_STOCK_PRINT("", "2024-05-01", "2024-06-30", k).Tables(0)).ToArray()
        Assert.Equal("QUALVNO Item_Name Closing Value", String.Join(" ", sets(0).Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName)))
        Assert.Equal(500D, CDec(sets(0).Rows(0)("Value")))
        ' Split by colour, opening stock (colour 0) keeps its 10 at 5 = 50, because the sale draws
        ' only on the colour 1 lot, leaving 100 − 60 = 40 at 10 = 400.
        Assert.Equal({"0:50.00", "1:400.00"}, sets(1).Rows.Cast(Of DataRow)().Select(Function(r) r("COLOVNO") & ":" & r("Value")))
        Assert.Equal(50D, CDec(sets(2).Rows(0)("Balance")))
        Assert.Equal(60D, CDec(Row(sets(3), "ACCODE", Party)("OutQty")))
        ' The opening figure on 1 May already includes April's purchase (10 + 100 = 110); nothing
        ' comes in, 60 goes out and 50 remain.
        Assert.Equal({110D, 0D, 60D, 50D}, {"Opening", "InQty", "OutQty", "Closing"}.Select(Function(c) CDec(sets(4).Rows(0)(c))))
    End Sub
End Class
