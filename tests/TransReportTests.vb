Public Class TransReportTests
    Private Const Comp As Integer = 9001, Other As Integer = 9002
    Private ReadOnly Party, Supplier, Cash, Bank, Rent, SaleBook, PurBook, Item, SaleVno As Integer

    ' Company 9001 afresh: ledgers in default groups, a SALE and a PURCHASE book, an item with 10 in opening stock; then
    ' a purchase of 100 at 10 (April), a sale of 60 at 20 (May) and one of 5 (July), a receipt of 500 against the May
    ' sale into the bank and 200 rent paid in cash.
    Public Sub New()
        CommonDAL.gCompId = Comp : CommonDAL.gYearId = Comp : CommonDAL.gLogId = 1
        CommonTests.Execute("DELETE d FROM D_Trans d JOIN M_Trans t ON t.VNO = d.TRANVNO WHERE t.COMPCODE IN (9001, 9002);
              DELETE d FROM D_Ledger d JOIN M_Ledger l ON l.V_id = d.V_id WHERE l.COMPCODE IN (9001, 9002);
              DELETE FROM M_Trans WHERE COMPCODE IN (9001, 9002); DELETE FROM M_Ledger WHERE COMPCODE IN (9001, 9002);
              DELETE FROM Acc_Ledger_Master WHERE Comp_Id = 9001; DELETE FROM M_LedgerGroupMaster WHERE Company_Id = 9001;
              DELETE FROM Book_Setting WHERE COMPCODE IN (9001, 9002); DELETE FROM M_Item WHERE Company_Id = 9001")
        Party = Ledger("Party", "Sundry Debtors", "24AAAAA0000A1Z5") : Supplier = Ledger("Supplier", "Sundry Creditors", "24BBBBB0000B1Z5")
        Cash = Ledger("Cash", "Cash-in-Hand") : Bank = Ledger("Bank", "Bank Accounts") : Rent = Ledger("Rent", "Indirect Expenses")
        SaleBook = CommonTests.NewId("INSERT INTO Book_Setting (Book_Name, Book_Type, COMPCODE) VALUES ('Sales', 'SALE', @p0)", Comp)
        PurBook = CommonTests.NewId("INSERT INTO Book_Setting (Book_Name, Book_Type, COMPCODE) VALUES ('Purchases', 'PURCHASE', @p0)", Comp)
        Item = CommonTests.NewId("INSERT INTO M_Item (Item_Name, HSN_No, Opn_Bal, Opn_Rate, Company_Id) VALUES ('Cloth', '5208', 10, 5, @p0)", Comp)
        Trans(PurBook, Supplier, #4/10/2024#, 100, 10)
        SaleVno = Trans(SaleBook, Party, #5/5/2024#, 60, 20)
        Trans(SaleBook, Party, #7/1/2024#, 5, 20)
        Voucher("R", Bank, Party, 500, #5/20/2024#, SaleVno)
        Voucher("P", Cash, Rent, 200, #5/25/2024#)
    End Sub

    Private Shared Function Ledger(name As String, group As String, Optional gstin As String = "") As Integer
        Dim g As Integer = CommonTests.NewId("INSERT INTO M_LedgerGroupMaster (LedgerGroup_Name, Company_Id, Active) VALUES (@p0, @p1, 1)", group, Comp)
        Return CommonTests.NewId("INSERT INTO Acc_Ledger_Master (Account_Name, Group_Id, Comp_Id, GST_TIN_NO) VALUES (@p0, @p1, @p2, @p3)", name, g, Comp, gstin)
    End Function

    ' A bill of one line with 5% GST split into CGST and SGST.
    Private Function Trans(book As Integer, party As Integer, d As Date, qty As Decimal, rate As Decimal) As Integer
        Dim lines As New DataTable()
        For Each c In "SRNO QUALVNO COLOVNO DESIGNVNO SIZEVNO BARCODE PCS QTY RATE GROSSRATE AMOUNT GSTP CGST SGST IGST CESS REMARK1 REMARK2 REMARK3 REMARK4 AGDVNO".Split(" "c)
            lines.Columns.Add(c)
        Next
        Dim amt As Decimal = qty * rate, tax As Decimal = amt * 0.025D
        lines.Rows.Add(1, Item, 1, 0, 0, "", 1, qty, rate, rate, amt, 5, tax, tax, 0, 0, "", "", "", "", 0)
        Dim q As New DataTable()
        q.Columns.Add("SRNO") : q.Columns.Add("TAKANO") : q.Columns.Add("PCS") : q.Columns.Add("QTY")
        Return CInt(New M_Trans().InsertM_Trans(New M_Trans_Model With {._BOOKVNO = book, ._ACCODE = party, ._BILLNO = "B" & qty,
            ._EDATE = d, ._DUEDATE = d, ._CHALDATE = d, ._CRDRDATE = d, ._ORDERDATE = d, ._AGAINSTDATE = d, ._TRNSDATE = d, ._ShipDate = d,
            ._GROSSAMT = amt, ._TCGST = tax, ._TSGST = tax, ._NETAMT = amt + 2 * tax, ._Dt_Detail = lines, ._Dt_Qnty_Detail = q}))
    End Function

    Private Shared Sub Voucher(type As String, cashBank As Integer, acc As Integer, amt As Decimal, d As Date, ParamArray bills() As Integer)
        Dim dt As New DataTable()
        dt.Columns.Add("BILLVNO", GetType(Integer)) : dt.Columns.Add("BILLNO") : dt.Columns.Add("AMOUNT", GetType(Decimal))
        For Each b In bills : dt.Rows.Add(b, "B60", amt) : Next
        Call New Payment_Receipt().Insert(New Payment_Receipt_Model With {.PayRecType = type, .EDATE = d, .CashBankCode = cashBank,
            .ACCODE = acc, .AMOUNT = amt, .ChequeNo = "", .BankName = "", .Remark1 = "", .Remark2 = "", .Remark3 = "", .V_NO = 1, ._Dt_Detail = dt})
    End Sub

    Private Shared Function Row(t As DataTable, col As String, v As Object) As DataRow
        Return t.Select(col & "=" & v)(0)
    End Function

    <Fact>
    Public Sub ProfitAndLossAndBalanceSheetBalance()
        Dim pl As DataSet = M_Trans.GET_PL_REPORT(Comp, "", "", 0, "2024-06-30", 0, "2024-04-01")
        Assert.Equal(1260D, CDec(Row(pl.Tables(0), "Account_id", -SaleBook)("Amount")))
        Assert.Equal({1260D, 1250D, 10D}, {"Income", "Expense", "NetProfit"}.Select(Function(c) CDec(pl.Tables(1).Rows(0)(c))))
        Dim bs As DataSet = M_Trans.GET_BALANCESHEET_REPORT_PRINT(Comp, "", "", 0, "2024-06-30", 0)
        Assert.Equal("Assets", Row(bs.Tables(0), "Account_id", Party)("Side"))
        Assert.Equal(760D, CDec(Row(bs.Tables(0), "Account_id", Party)("Amount")))
        Assert.Equal("Liabilities", Row(bs.Tables(0), "Account_id", Cash)("Side"))
        Assert.Equal(1260D, CDec(bs.Tables(1).Rows(0)("Assets")))
        Assert.Equal(1260D, CDec(bs.Tables(1).Rows(0)("Liabilities")))
    End Sub

    <Fact>
    Public Sub LedgerDayBookAndTrialBalanceShowTheEntries()
        Dim ds As DataSet = M_Trans.GET_LEDGER_PRINT_REPORT(" AND Account_id=" & Party, "2024-05-01", "2024-06-30")
        Assert.Equal(760D, CDec(ds.Tables(0).Rows(0)("Closing")))
        Assert.Equal({"Sales:1260.00:0.00", "Bank:0.00:500.00"}, ds.Tables(1).Rows.Cast(Of DataRow)().Select(Function(r) r("Particulars") & ":" & r("Dr") & ":" & r("Cr")))
        Dim day As DataTable = M_Trans.GET_DAYBOOK_REPORT("2024-05-20")
        Assert.Equal({Bank, Party}, day.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("Account_id"))))
        Dim tb As DataTable = M_Trans.GET_TRIAL_BAL_PRINT_REPORT("", "2024-04-01", "2024-06-30").Tables(0)
        Assert.Equal(CDec(tb.Compute("SUM(Debit)", "")), CDec(tb.Compute("SUM(Credit)", "")))
        Assert.Equal(-200D, CDec(Row(M_Trans.GET_LEDGER_REPORT(Comp, "", "", "", 0, 0, "2024-04-01", "2024-06-30", 0), "Account_id", Cash)("Closing")))
        Dim debtors As Integer = CInt(CommonTests.Query("SELECT Group_Id FROM Acc_Ledger_Master WHERE Account_id=@p0", Party).Rows(0)(0))
        Assert.Equal({Party}, M_Trans.GET_LEDGER_REPORT(Comp, "", "", "", 0, debtors, "2024-04-01", "2024-06-30", 0).Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("Account_id"))))
    End Sub

    <Fact>
    Public Sub PartysOutstandingAndCollection()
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
        Dim st As DataRow = M_Trans.GET_STOCK_REPORT(Item, "2024-06-30").Rows(0)
        Assert.Equal({110D, 60D, 50D}, {"InQty", "OutQty", "Closing"}.Select(Function(c) CDec(st(c))))
        Assert.Equal(50D, CDec(M_Trans.GET_LEDGERSTOCK_REPORT(Item, Comp, "", "2024-06-30", "2024-05-01").Rows(0)("Balance")))
    End Sub

    <Fact>
    Public Sub MonthsGstReturns()
        Dim r1 As DataRow = M_Trans.GET_GSTR1SUMMARY_REPORT(Comp, "2024-05-01", "2024-05-31").Rows(0)
        Assert.Equal({"B2B", "1200.00", "30.00"}, {"Kind", "Taxable", "CGST"}.Select(Function(c) r1(c).ToString()))
        Dim b3 As DataSet = M_Trans.GET_GSTR3B_EXCEL(Comp, "2024-04-01", "2024-06-30")
        Assert.Equal(30D, CDec(b3.Tables(0).Rows(0)("SGST")))
        Assert.Equal(25D, CDec(b3.Tables(1).Rows(0)("SGST")))
        Dim d As New DataTable()
        For Each c In "RMONTH RYEAR GST_NO Invoice_No Invoice_Date TaxValue SGST CGST IGST CESS VALUE".Split(" "c) : d.Columns.Add(c) : Next
        d.Rows.Add(4, 2024, "24BBBBB0000B1Z5", "B100", "2024-04-10", 1010, 25, 25, 0, 0, 1060)
        Assert.Equal("Mismatch", M_Trans.GET_GSTR2DETAIL_REPORT(Comp, 4, 2024, 4, 2024, d, 5, 0).Rows(0)("Status"))
        Assert.Equal("Matched", M_Trans.GET_GSTR2DETAIL_REPORT(Comp, 4, 2024, 4, 2024, d, 20, 0).Rows(0)("Status"))
    End Sub

    <Fact>
    Public Sub DatesOutsideTheRangeAreLeftOut()
        Dim pl As DataRow = M_Trans.GET_PL_REPORT(Comp, "", "", 0, "2024-06-30", 0, "2024-05-01").Tables(1).Rows(0)
        Assert.Equal({1260D, 200D}, {"Income", "Expense"}.Select(Function(c) CDec(pl(c))))
        Assert.Equal(0, M_Trans.GET_GSTR1SUMMARY_REPORT(Comp, "2024-06-01", "2024-06-30").Rows.Count)
        Assert.Equal(45D, CDec(M_Trans.GET_STOCK_REPORT(Item, "2024-07-31").Rows(0)("Closing")))
        Assert.Equal(50D, CDec(M_Trans.GET_STOCK_REPORT(Item, "2024-06-30").Rows(0)("Closing")))
        Dim led As DataSet = M_Trans.GET_LEDGER_PRINT_REPORT(" AND Account_id=" & Party, "2024-05-10", "2024-06-30")
        Assert.Equal({1260D, 0D, 500D, 760D}, {"Opening", "Debit", "Credit", "Closing"}.Select(Function(c) CDec(led.Tables(0).Rows(0)(c))))
        Assert.Equal(1, led.Tables(1).Rows.Count)
    End Sub

    <Fact>
    Public Sub AnotherCompanysEntriesAreLeftOut()
        CommonDAL.gCompId = Other
        Dim book As Integer = CommonTests.NewId("INSERT INTO Book_Setting (Book_Name, Book_Type, COMPCODE) VALUES ('Other', 'SALE', @p0)", Other)
        Trans(book, Party, #5/6/2024#, 7, 20)
        CommonDAL.gCompId = Comp
        Assert.Equal(1260D, CDec(M_Trans.GET_PL_REPORT(Comp, "", "", 0, "2024-06-30", 0, "2024-04-01").Tables(1).Rows(0)("Income")))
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
        Assert.Equal({"0:50.00", "1:400.00"}, sets(1).Rows.Cast(Of DataRow)().Select(Function(r) r("COLOVNO") & ":" & r("Value")))
        Assert.Equal(50D, CDec(sets(2).Rows(0)("Balance")))
        Assert.Equal(60D, CDec(Row(sets(3), "ACCODE", Party)("OutQty")))
        Assert.Equal({110D, 0D, 60D, 50D}, {"Opening", "InQty", "OutQty", "Closing"}.Select(Function(c) CDec(sets(4).Rows(0)(c))))
    End Sub
End Class
