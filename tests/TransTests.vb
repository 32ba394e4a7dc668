Public Class TransTests
    Private ReadOnly Tag As String = Guid.NewGuid().ToString("N").Substring(0, 10)
    Private ReadOnly Book As Integer

    Public Sub New()
        CommonDAL.gCompId = 7001 : CommonDAL.gYearId = 1 : CommonDAL.gLogId = 1
        Book = NewBook("SALE", 0)
    End Sub

    Private Shared Function Ps(v() As Object) As SqlParameter()
        Return v.Select(Function(x, i) New SqlParameter("@p" & i, x)).ToArray()
    End Function
    Private Shared Function Query(sql As String, ParamArray v() As Object) As DataTable
        Return CommonTests.Query(sql, Ps(v))
    End Function
    Private Shared Sub Exec(sql As String, ParamArray v() As Object)
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.Text, sql, Ps(v))
    End Sub

    Private Function NewBook(type As String, against As Integer) As Integer
        Exec("INSERT INTO Book_Setting (Book_Name, Book_Type, AGBOOKVNO, COMPCODE) VALUES (@p0, @p1, @p2, 7001)", Tag & type, type, against)
        Return CInt(Query("SELECT MAX(BOOKVNO) FROM Book_Setting WHERE Book_Name=@p0", Tag & type).Rows(0)(0))
    End Function

    ' Lines as (SRNO, QUALVNO, QTY, AGDVNO); quantities as (SRNO, TAKANO, QTY).
    Private Shared Function Dtl(ParamArray r() As Object) As DataTable
        Dim dt As New DataTable()
        For Each c In "SRNO QUALVNO COLOVNO DESIGNVNO SIZEVNO BARCODE PCS QTY RATE GROSSRATE AMOUNT GSTP CGST SGST IGST CESS REMARK1 REMARK2 REMARK3 REMARK4 AGDVNO".Split(" "c)
            dt.Columns.Add(c)
        Next
        For i As Integer = 0 To r.Length - 1 Step 4
            dt.Rows.Add(r(i), r(i + 1), 2, 0, 0, "BC" & r(i + 1), 1, r(i + 2), 10, 10, CDec(r(i + 2)) * 10, 5, 0, 0, 0, 0, "L" & r(i), "", "", "", r(i + 3))
        Next
        Return dt
    End Function

    Private Shared Function Qn(ParamArray r() As Object) As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("SRNO") : dt.Columns.Add("TAKANO") : dt.Columns.Add("PCS") : dt.Columns.Add("QTY")
        For i As Integer = 0 To r.Length - 1 Step 3
            dt.Rows.Add(r(i), r(i + 1), 1, r(i + 2))
        Next
        Return dt
    End Function

    Private Function Model(book As Integer, billNo As String, lines As DataTable, Optional takas As DataTable = Nothing) As M_Trans_Model
        Dim d As Date = #5/1/2024#
        Return New M_Trans_Model With {._BOOKVNO = book, ._ACCODE = 7001, ._BILLNO = billNo & Tag, ._BillNoPrefix = "S", ._BillNoSeries = 1,
            ._EDATE = d, ._DUEDATE = d, ._CHALDATE = d, ._CRDRDATE = d, ._ORDERDATE = d, ._AGAINSTDATE = d, ._TRNSDATE = d, ._ShipDate = d,
            ._NETAMT = 100, ._REMARK1 = "R" & Tag, ._Dt_Detail = lines, ._Dt_Qnty_Detail = If(takas, Qn())}
    End Function

    Private Function Insert(book As Integer, billNo As String, lines As DataTable, Optional takas As DataTable = Nothing) As Integer
        Return CInt(New M_Trans().InsertM_Trans(Model(book, billNo, lines, takas)))
    End Function

    Private Shared Function Count(table As String, vno As Integer) As Integer
        Return CInt(Query("SELECT COUNT(*) FROM " & table & " WHERE TRANVNO=@p0", vno).Rows(0)(0))
    End Function

    <Fact>
    Public Sub EnteredTransactionIsReopenedWithItsLinesAndTheFormsSettings()
        Dim vno As Integer = Insert(Book, "A", Dtl(1, 11, 5, 0, 2, 12, 3, 0), Qn(1, 1, 2.5, 1, 2, 2.5))
        Dim ds As DataSet = M_Trans.TRANLOAD(" AND Book_Setting.BOOKVNO=" & Book, " AND 1=0", " AND Book_Design.BOOKVNO=" & Book, " AND M_Trans.BOOKVNO=" & Book)
        Assert.Equal(4, ds.Tables.Count)
        Assert.Equal("SALE", ds.Tables(0).Rows(0)("Book_Type"))
        Assert.Equal(vno, CInt(ds.Tables(3).Rows(0)("VNO")))
        Assert.Equal("A" & Tag, ds.Tables(3).Rows(0)("BILLNO"))
        Dim lines As DataTable = Query("SELECT SRNO, QUALVNO, QTY, REMARK1 FROM D_Trans WHERE TRANVNO=@p0 ORDER BY SRNO", vno)
        Assert.Equal(2, lines.Rows.Count)
        Assert.Equal(3D, CDec(lines.Rows(1)("QTY")))
        Assert.Equal(2, Count("D_Trans_Qnty", vno))
    End Sub

    <Fact>
    Public Sub UpdateReplacesTheLinesAndKeepsTheLineIdsOfTheSameSrNo()
        Dim vno As Integer = Insert(Book, "U", Dtl(1, 11, 5, 0, 2, 12, 3, 0), Qn(1, 1, 5, 2, 2, 3))
        Dim first As Integer = CInt(Query("SELECT D_VNO FROM D_Trans WHERE TRANVNO=@p0 AND SRNO=1", vno).Rows(0)(0))
        Dim m As M_Trans_Model = Model(Book, "U2", Dtl(1, 11, 7, 0), Qn(1, 1, 7))
        m._VNO = vno
        Assert.Equal(vno, CInt(New M_Trans().UpdateM_Trans(m)))
        Dim lines As DataTable = Query("SELECT D_VNO, QTY FROM D_Trans WHERE TRANVNO=@p0", vno)
        Assert.Equal(1, lines.Rows.Count)
        Assert.Equal(first, CInt(lines.Rows(0)("D_VNO")))
        Assert.Equal(7D, CDec(lines.Rows(0)("QTY")))
        Assert.Equal(1, Count("D_Trans_Qnty", vno))
        Assert.Equal("U2" & Tag, Query("SELECT BILLNO FROM M_Trans WHERE VNO=@p0", vno).Rows(0)(0))
        m._VNO = -1
        Assert.Equal(0, CInt(New M_Trans().UpdateM_Trans(m)))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheHeaderLinesAndQuantities()
        Dim vno As Integer = Insert(Book, "D", Dtl(1, 11, 5, 0), Qn(1, 1, 5))
        Assert.Equal(1, M_Trans.Delete(vno))
        Assert.Equal(0, Count("D_Trans", vno) + Count("D_Trans_Qnty", vno) + Query("SELECT VNO FROM M_Trans WHERE VNO=@p0", vno).Rows.Count)
        Assert.Equal(0, M_Trans.Delete(vno))
    End Sub
End Class
