''' <summary>
''' Checks M_Trans's entry side: saving, reloading, updating and deleting transactions with their
''' lines and taka rows, bill and voucher numbering, entries brought in against orders, challans and
''' bills, book design, barcodes, bulk edits and prints. Tbl, Dtl and Qn build the tables a model
''' carries; Model fills an M_Trans_Model for company 7001, and Insert saves it through
''' InsertM_Trans. Each instance has its own SALE book and a random Tag appended to bill numbers and
''' names, so rows left by other tests do not affect its counts. Tests switch the shared CommonDAL
''' company and year, and the constructor resets them.
''' </summary>
<Collection("Company_Master")>
Public Class TransTests
    ''' <summary>
    ''' Ten hex characters from a new GUID, different for each instance.
    ''' </summary>
    Private ReadOnly Tag As String = Guid.NewGuid().ToString("N").Substring(0, 10)
    Private ReadOnly Book As Integer

    Public Sub New()
        ' xUnit creates a new instance per test, so this undoes any switch an earlier test made to
        ' company 7002 or year 2.
        CommonDAL.gCompId = 7001 : CommonDAL.gYearId = 1 : CommonDAL.gLogId = 1
        Book = NewBook("SALE", 0)
    End Sub

    Private Function NewBook(type As String, against As Integer) As Integer
        ' The book is named Tag plus its type, which the print test reads back, and against is
        ' stored as AGBOOKVNO; the challan test sets a bill book against its challan book this
        ' way.
        Return CommonTests.NewId("INSERT INTO Book_Setting (Book_Name, Book_Type, AGBOOKVNO, COMPCODE) VALUES (@p0, @p1, @p2, 7001)", Tag & type, type, against)
    End Function

    ' A DataTable of the named columns, filled row by row from v.
    Private Shared Function Tbl(cols As String, ParamArray v() As Object) As DataTable
        Dim dt As New DataTable()
        For Each c In cols.Split(" "c) : dt.Columns.Add(c) : Next
        ' Values are taken one row's width at a time, so v must hold whole rows; with no values
        ' the table stays empty, which is how Dtl starts.
        For i As Integer = 0 To v.Length - 1 Step dt.Columns.Count : dt.Rows.Add(v.Skip(i).Take(dt.Columns.Count).ToArray()) : Next
        Return dt
    End Function
    Private Shared Function Dt(t As DataTable) As M_Trans_Model
        Return New M_Trans_Model With {._Dt_Detail = t}
    End Function

    ' Lines as (SRNO, QUALVNO, QTY, AGDVNO); quantities as (SRNO, TAKANO, QTY).
    Private Shared Function Dtl(ParamArray r() As Object) As DataTable
        Dim dt As DataTable = Tbl("SRNO QUALVNO COLOVNO DESIGNVNO SIZEVNO BARCODE PCS QTY RATE GROSSRATE AMOUNT GSTP CGST SGST IGST CESS REMARK1 REMARK2 REMARK3 REMARK4 AGDVNO")
        For i As Integer = 0 To r.Length - 1 Step 4 : dt.Rows.Add(r(i), r(i + 1), 2, 0, 0, "", 1, r(i + 2), 10, 10, 0, 5, 0, 0, 0, 0, "", "", "", "", r(i + 3)) : Next
        Return dt
    End Function

    Private Shared Function Qn(ParamArray r() As Object) As DataTable
        Dim dt As DataTable = Tbl("SRNO TAKANO PCS QTY")
        ' Every three values make a taka row: the line's SRNO, the taka number and a quantity,
        ' with PCS 1.
        For i As Integer = 0 To r.Length - 1 Step 3 : dt.Rows.Add(r(i), r(i + 1), 1, r(i + 2)) : Next
        Return dt
    End Function

    Private Function Model(book As Integer, billNo As String, lines As DataTable, Optional takas As DataTable = Nothing) As M_Trans_Model
        Dim d As Date = #5/1/2024#
        ' Bill numbers end in Tag, so the duplicate check sees only this instance's bills; NETAMT
        ' 100 is what GetDataTable reports as outstanding.
        Return New M_Trans_Model With {._BOOKVNO = book, ._ACCODE = 7001, ._BILLNO = billNo & Tag, ._BillNoPrefix = "S", ._BillNoSeries = 1,
            ._EDATE = d, ._DUEDATE = d, ._CHALDATE = d, ._CRDRDATE = d, ._ORDERDATE = d, ._AGAINSTDATE = d, ._TRNSDATE = d, ._ShipDate = d,
            ._NETAMT = 100, ._REMARK1 = "R" & Tag, ._Dt_Detail = lines, ._Dt_Qnty_Detail = If(takas, Qn())}
    End Function

    Private Function Insert(book As Integer, billNo As String, lines As DataTable, Optional takas As DataTable = Nothing) As Integer
        Return CInt(New M_Trans().InsertM_Trans(Model(book, billNo, lines, takas)))
    End Function

    Private Shared Function LineId(vno As Integer, srNo As Integer) As Integer
        ' This D_VNO is what later lines name in AGDVNO to be entered against this line.
        Return CInt(CommonTests.Query("SELECT D_VNO FROM D_Trans WHERE TRANVNO=@p0 AND SRNO=@p1", vno, srNo).Rows(0)(0))
    End Function

    Private Shared Function Sizes(ds As DataSet) As Integer()
        Return ds.Tables.Cast(Of DataTable).Select(Function(t) t.Rows.Count).ToArray()
    End Function

    Private Shared Function Count(table As String, vno As Integer) As Integer
        ' The table name is concatenated into the SQL.
        Return CInt(CommonTests.Query("SELECT COUNT(*) FROM " & table & " WHERE TRANVNO=@p0", vno).Rows(0)(0))
    End Function

    <Fact>
    Public Sub EnteredTransactionIsReopenedWithItsLinesAndTheFormsSettings()
        ' In the Sale book that a new company gets from its first-run defaults.
        Dim comp As Long = New Company_Master().Insert(CompanyTests.NewCompany("Co" & Tag, Nothing))
        Call New Company_Master().ByDefaultEntry()
        CommonDAL.gCompId = CInt(comp)
        Dim book As Integer = CInt(M_Trans.TRANLOAD(" AND COMPCODE=" & comp & " AND Book_Type='SALE'", "", "", "").Tables(0).Rows(0)("BOOKVNO"))
        Dim vno As Integer = Insert(book, "A", Dtl(1, 11, 5, 0, 2, 12, 3, 0), Qn(1, 1, 2.5, 1, 2, 2.5))
        ' One condition per table: book setting, a table emptied by 1=0, the book's design (none
        ' yet) and its transactions, hence sizes 1, 0, 0, 1.
        Dim ds As DataSet = M_Trans.TRANLOAD(" AND Book_Setting.BOOKVNO=" & book, " AND 1=0", " AND Book_Design.BOOKVNO=" & book, " AND M_Trans.BOOKVNO=" & book)
        Assert.Equal({1, 0, 0, 1}, Sizes(ds))
        Assert.Equal("SALE", ds.Tables(0).Rows(0)("Book_Type"))
        Assert.Equal(vno, CInt(ds.Tables(3).Rows(0)("VNO")))
        ds = M_Trans.GetFillData(" AND M_Trans.VNO=" & vno, " AND D_Trans.TRANVNO=" & vno)
        Assert.Equal({1, 2, 2}, Sizes(ds))
        Assert.Equal("A" & Tag, ds.Tables(0).Rows(0)("BILLNO"))
        Assert.Equal(3D, CDec(ds.Tables(1).Rows(1)("QTY")))
        Assert.Equal(100D, CDec(M_Trans.GetDataTable(" AND M_Trans.VNO=" & vno, "1").Rows(0)("OUTAMT")))
        Assert.Equal(2, M_Trans.GetDetailDataTable(book).Rows.Count)
        Assert.Equal(2, M_Trans.GetVoucherDetail(vno, "T").Tables(1).Rows.Count)
        ' This cleanup runs only when every assertion above passes.
        Company_Master.Delete(CInt(comp))
    End Sub

    <Fact>
    Public Sub InUseBlockedPartyAndModifyRegister()
        Dim vno As Integer = Insert(Book, "I", Dtl(1, 11, 5, 0))
        Assert.Equal(0, M_Trans.VNO_INUSE(vno))
        Insert(NewBook("SALE RETURN", Book), "R", Dtl(1, 11, 2, LineId(vno, 1)))
        Assert.Equal(1, M_Trans.VNO_INUSE(vno))
        CommonTests.Query("INSERT INTO Acc_Ledger_Master (Account_Name, AccLockDate, Comp_Id) VALUES (@p0, '2024-03-31', 7001)", "P" & Tag)
        Dim party As Integer = CInt(CommonTests.Query("SELECT Account_id FROM Acc_Ledger_Master WHERE Account_Name=@p0", "P" & Tag).Rows(0)(0))
        ' For a ledger locked up to 31 March, an entry on that date is blocked and one on 1 April
        ' is not.
        Assert.True(M_Trans.GetPartyIsBlocked(#3/31/2024#, party))
        Assert.False(M_Trans.GetPartyIsBlocked(#4/1/2024#, party))
        Assert.Equal(1, CInt(New M_Trans().UpdateModifyRegister(Dt(Tbl("VNO ModType USERID MDATE REMARK", vno, "EDIT", 1, "2024-05-02", Tag)))))
        Assert.Equal("EDIT", CommonTests.Query("SELECT ModType FROM Modify_Register WHERE VNO=@p0 AND COMPCODE=7001", vno).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub UpdateReplacesTheLinesAndKeepsTheLineIdsOfTheSameSrNo()
        ' Two lines and two taka rows are replaced by one line of 7 with one taka row.
        Dim vno As Integer = Insert(Book, "U", Dtl(1, 11, 5, 0, 2, 12, 3, 0), Qn(1, 1, 5, 2, 2, 3))
        Dim first As Integer = LineId(vno, 1)
        Dim m As M_Trans_Model = Model(Book, "U2", Dtl(1, 11, 7, 0), Qn(1, 1, 7))
        m._VNO = vno
        ' The update returns the VNO. Line SRNO 1 keeps its D_VNO while SRNO 2 and the extra taka
        ' row disappear.
        Assert.Equal(vno, CInt(New M_Trans().UpdateM_Trans(m)))
        Dim lines As DataTable = CommonTests.Query("SELECT D_VNO, QTY FROM D_Trans WHERE TRANVNO=@p0", vno)
        Assert.Equal(1, lines.Rows.Count)
        Assert.Equal(first, CInt(lines.Rows(0)("D_VNO")))
        Assert.Equal(7D, CDec(lines.Rows(0)("QTY")))
        Assert.Equal(1, Count("D_Trans_Qnty", vno))
        Assert.Equal("U2" & Tag, CommonTests.Query("SELECT BILLNO FROM M_Trans WHERE VNO=@p0", vno).Rows(0)(0))
        m._VNO = -1
        ' An unknown VNO updates nothing and returns 0.
        Assert.Equal(0, CInt(New M_Trans().UpdateM_Trans(m)))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheHeaderLinesAndQuantities()
        Dim vno As Integer = Insert(Book, "D", Dtl(1, 11, 5, 0), Qn(1, 1, 5))
        ' Returns 1 when the transaction existed and 0 on a second attempt.
        Assert.Equal(1, M_Trans.Delete(vno))
        Assert.Equal(0, Count("D_Trans", vno) + Count("D_Trans_Qnty", vno) + CommonTests.Query("SELECT VNO FROM M_Trans WHERE VNO=@p0", vno).Rows.Count)
        Assert.Equal(0, M_Trans.Delete(vno))
    End Sub

    <Fact>
    Public Sub DuplicateBillNumberIsRefusedInTheSameBookCompanyAndYearAndForPurchasesOfTheSameSupplier()
        Dim vno As Integer = Insert(Book, "X", Dtl(1, 11, 5, 0))
        ' In a sale book the number is taken whatever the party, here 7002, but naming the
        ' transaction's own VNO does not count as a duplicate.
        Dim m As M_Trans_Model = Model(Book, "X", Dtl()) : m._ACCODE = 7002
        Assert.Equal(1, New M_Trans().M_Trans_INVNOCHECK(m))
        m._VNO = vno
        Assert.Equal(0, New M_Trans().M_Trans_INVNOCHECK(m))
        ' In a purchase book a number repeats only for the same supplier: X entered for 7001
        ' leaves 7002 free.
        m._VNO = 0 : m._BOOKVNO = NewBook("PURCHASE", 0)
        Assert.Equal(0, New M_Trans().M_Trans_INVNOCHECK(m))
        Insert(m._BOOKVNO, "X", Dtl())
        Assert.Equal(0, New M_Trans().M_Trans_INVNOCHECK(m))
        m._ACCODE = 7001
        Assert.Equal(1, New M_Trans().M_Trans_INVNOCHECK(m))
    End Sub

    Private Function VNo(comp As Integer, prefix As String) As Integer
        ' Gives the next voucher number for Book in the given company, year 1 and prefix.
        Return CInt(M_Trans.GetVoucherNo(comp, 1, Book.ToString(), prefix).Rows(0)("VoucherNo"))
    End Function
    Private Function MaxTaka(item As Integer) As Integer
        Return CInt(M_Trans.GET_MaxTakaNo(Book, item).Rows(0)("MaxTakaNo"))
    End Function
    Private Function InsertNo(series As Integer, takas As DataTable) As Integer
        Dim m As M_Trans_Model = Model(Book, "N" & series, Dtl(1, 11, 5, 0, 2, 12, 5, 0), takas)
        m._BillNoSeries = series
        Return CInt(New M_Trans().InsertM_Trans(m))
    End Function

    <Fact>
    Public Sub NextVoucherAndTakaNumbersFollowTheBook()
        ' Series 1 and 2 use prefix S, so the next S is 3 and the unused T starts at 1. Takas 1, 2
        ' and 3 belong to item 11 and taka 7 to item 12; item 13 has none.
        InsertNo(1, Qn(1, 1, 2, 1, 2, 3, 2, 7, 5))
        InsertNo(2, Qn(1, 3, 5))
        Assert.Equal(3, VNo(7001, "S"))
        Assert.Equal(1, VNo(7001, "T"))
        Assert.Equal(3, MaxTaka(11))
        Assert.Equal(7, MaxTaka(12))
        Assert.Equal(0, MaxTaka(13))
        Assert.Equal({1, 2, 3, 7}, M_Trans.GET_ExistingTakaNo(Book).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("TAKANO"))).ToArray())
    End Sub

    <Fact>
    Public Sub AnotherCompanyOrYearIsKeptApart()
        ' Book gets series 4 in 7001 year 1, 9 in 7002 and 8 in year 2. Only series 4 counts for
        ' 7001 year 1: the next S is 5, item 11's highest taka stays 3 rather than 50 or 60, and
        ' there is one taka row and two lines. 7002 carries on from 9 to 10.
        InsertNo(4, Qn(1, 3, 5))
        CommonDAL.gCompId = 7002
        InsertNo(9, Qn(1, 50, 5))
        CommonDAL.gCompId = 7001 : CommonDAL.gYearId = 2
        InsertNo(8, Qn(1, 60, 5))
        CommonDAL.gYearId = 1
        Assert.Equal(1, New M_Trans().M_Trans_INVNOCHECK(Model(Book, "N4", Dtl())))
        Assert.Equal(5, VNo(7001, "S"))
        Assert.Equal(10, VNo(7002, "S"))
        Assert.Equal(3, MaxTaka(11))
        Assert.Equal(1, M_Trans.GET_ExistingTakaNo(Book).Rows.Count)
        Assert.Equal(2, M_Trans.GetDetailDataTable(Book).Rows.Count)
    End Sub

    <Fact>
    Public Sub ChallanOrderAndBillAreBroughtInUntilUsedUp()
        ' The bill book is set against the challan book, which Get_agnstbIsChlnType reports as Y;
        ' Book, set against 0, gives Nothing.
        Dim chBook As Integer = NewBook("SALE CHALLAN", 0), ordBook As Integer = NewBook("SALE ORDER", 0)
        Dim billBook As Integer = NewBook("SALE BILL", chBook)
        Assert.Equal("Y", M_Trans.Get_agnstbIsChlnType(billBook))
        Assert.Null(M_Trans.Get_agnstbIsChlnType(Book))
        Dim ord As Integer = Insert(ordBook, "O", Dtl(1, 11, 10, 0))
        Dim pend = Function(type As String) CDec(M_Trans.M_Trans_Get_AgainstOrd_MasterData(ordBook, 7001, 7001, 0, type).Rows(0)("PENDQTY"))
        Assert.Equal(10D, pend("SALE CHALLAN"))
        Dim ch As Integer = Insert(chBook, "C", Dtl(1, 11, 4, LineId(ord, 1), 2, 12, 3, 0))
        Assert.Equal(6D, pend("SALE CHALLAN"))
        Assert.Equal(10D, pend("SALE BILL"))
        Assert.Equal(ch, CInt(M_Trans.M_Trans_Get_AgainstChln_MasterData(chBook, 7001).Rows(0)("VNO")))
        ' Once the bill has used both challan lines, the challan is no longer offered.
        Dim bill As Integer = Insert(billBook, "B", Dtl(1, 11, 4, LineId(ch, 1), 2, 12, 3, LineId(ch, 2)), Qn(1, 1, 4))
        Assert.Equal(0, M_Trans.M_Trans_Get_AgainstChln_MasterData(chBook, 7001).Rows.Count)
        Dim ds As DataSet = M_Trans.M_Trans_Get_AgainstBillNo(billBook, 7001, 7001, 0, 0, Book, 11, 0)
        Assert.Equal(4D, CDec(ds.Tables(0).Rows(0)("PENDQTY")))
        Assert.Equal(1, ds.Tables(1).Rows.Count)
        Insert(Book, "R", Dtl(1, 11, 1, LineId(bill, 1)))
        Assert.Equal(3D, CDec(M_Trans.M_Trans_Get_AgainstBillNo(billBook, 7001, 7001, 0, 0, Book, 0, 0).Tables(0).Rows(0)("PENDQTY")))
    End Sub

    <Fact>
    Public Sub BookSettingsAndDesignAreSavedAnewPerBook()
        Dim d As DataTable = Tbl("BOOKVNO Column_Name Caption Visible Width Col_Order", Book, "QTY", "Qty", 1, 80, 1, Book, "RATE", "Rate", 0, 60, 2)
        ' Saving a design replaces the book's previous rows, so after the second save only the
        ' Rate row remains.
        Assert.Equal(2, New M_Trans().Insert_Book_Design(Dt(d)))
        d.Rows.RemoveAt(0)
        Assert.Equal(1, New M_Trans().Insert_Book_Design(Dt(d)))
        Dim rows As DataTable = M_Trans.GetBook_Design_Setting(" AND Book_Design.BOOKVNO=" & Book)
        Assert.Equal("Rate", rows.Rows.Cast(Of DataRow).Single()("Caption"))
        Assert.Equal("SALE", M_Trans.GetBook_Setting(" AND Book_Setting.BOOKVNO=" & Book).Rows(0)("Book_Type"))
    End Sub

    <Fact>
    Public Sub BarcodeGivesTheItemAndItsGstRateOnTheDate()
        ' The item's own GST is 18, but it also has dated rates: 5% from 1 January and 12% from 1
        ' June.
        CommonTests.Query("INSERT INTO M_Item (Item_Name, Gst) VALUES (@p0, 18)", "I" & Tag)
        Dim item As Integer = CInt(CommonTests.Query("SELECT Item_Id FROM M_Item WHERE Item_Name=@p0", "I" & Tag).Rows(0)(0))
        CommonTests.Query("INSERT INTO M_Item_GST (Item_Id, From_Date, Gst) VALUES (@p0, '2024-01-01', 5), (@p0, '2024-06-01', 12)", item)
        Dim m As M_Trans_Model = Dt(Tbl("BARCODE QUALVNO COLOVNO DESIGNVNO SIZEVNO QTY RATE", Tag, item, 0, 0, 0, 1, 99, Tag & "2", item, 0, 0, 0, 1, 99))
        Assert.Equal(2, New M_Trans().Insert_BARCODEDETAIL(m))
        ' Saving the same two barcodes again still leaves two rows, not four.
        Assert.Equal(2, New M_Trans().Insert_BARCODEDETAIL(m))
        Dim cond As String = " AND Barcode_Detail.BARCODE LIKE '" & Tag & "%'"
        ' Without a date, each barcode shows the latest dated rate of 12 rather than the item's
        ' 18.
        Assert.Equal({12D, 12D}, M_Trans.Get_BarcodeDetail(cond).Rows.Cast(Of DataRow).Select(Function(x) CDec(x("GSTP"))))
        ' With these arguments and 1 May, one row comes back with the 5% then in force; on 1 July
        ' it is 12%.
        Dim r As DataRow = M_Trans.Get_BarcodeDetail(cond, "1", "0", "2024-05-01").Rows.Cast(Of DataRow).Single()
        Assert.Equal("I" & Tag, r("Item_Name"))
        Assert.Equal(5D, CDec(r("GSTP")))
        Assert.Equal(12D, CDec(M_Trans.Get_BarcodeDetail(cond, "1", "0", "2024-07-01").Rows(0)("GSTP")))
    End Sub

    <Fact>
    Public Sub ManyHeadersAndLinesAreChangedAtOnce()
        Dim vno As Integer = Insert(Book, "M", Dtl(1, 11, 5, 0))
        Dim h As DataTable = Tbl("VNO ACCODE BROKACCODE1 DUEDATE TRNSACCODE LRNO REMARK1", vno, 7001, 3, "2024-06-01", 4, "LR" & Tag, "new")
        Assert.Equal(1, New M_Trans().M_Trans_MultipleRecordUpdate(Dt(h)))
        Assert.Equal(1, New M_Trans().M_Trans_MultipleDetailRecordUpdate(Dt(Tbl("D_VNO QUALVNO COLOVNO DESIGNVNO SIZEVNO RATE AMOUNT REMARK1", LineId(vno, 1), 11, 2, 0, 0, 20, 100, "new"))))
        ' Under company 7002 the same header update changes nothing and returns 0, so LRNO keeps
        ' its first value.
        CommonDAL.gCompId = 7002
        h.Rows(0)("LRNO") = "other"
        Assert.Equal(0, New M_Trans().M_Trans_MultipleRecordUpdate(Dt(h)))
        Assert.Equal("LR" & Tag, M_Trans.GetVoucherDetail(vno, "T").Tables(0).Rows(0)("LRNO"))
        Assert.Equal(20D, CDec(M_Trans.GetVoucherDetail(vno, "T").Tables(1).Rows(0)("RATE")))
    End Sub

    <Fact>
    Public Sub PrintsGiveTheTransactionAndTheAddresses()
        Dim vno As Integer = Insert(Book, "P", Dtl(1, 11, 5, 0, 2, 12, 3, 0), Qn(1, 1, 5))
        Dim ds As DataSet = M_Trans.GetTransactionPrint(" AND M_Trans.VNO=" & vno)
        ' Returns the header, two lines and one taka row.
        Assert.Equal({1, 2, 1}, Sizes(ds))
        Assert.Equal(Tag & "SALE", ds.Tables(0).Rows(0)("Book_Name"))
        CommonTests.Query("INSERT INTO Acc_Ledger_Master (Account_Name, Address1, Comp_Id) VALUES (@p0, 'Ring Road', 7001)", "E" & Tag)
        ' The first condition matches nothing; the second finds the new ledger by name and returns
        ' its address.
        ds = M_Trans.GetEvelopPrint(" AND 1=0", " AND Acc_Ledger_Master.Account_Name='E" & Tag & "'")
        Assert.Equal(0, ds.Tables(0).Rows.Count)
        Assert.Equal("Ring Road", ds.Tables(1).Rows(0)("Address1"))
    End Sub
End Class
