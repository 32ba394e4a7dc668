''' <summary>
''' Exercises the item data layer for company 6001 and year 1. The tests cover insert, update and
''' delete with the item's dated GST lines, and the GST rate in force on a date. They also check
''' that bulk insert and update change only the current company's items, and the popups that report
''' GST and stock. A random Tag on each instance keeps names, codes and UQC unique. Line writes
''' transaction rows with direct SQL so stock and last-detail results can be checked against known
''' quantities.
''' </summary>
Public Class ItemTests
    ''' <summary>
    ''' The first ten hex digits of a GUID without hyphens, new for every test.
    ''' </summary>
    Private ReadOnly Tag As String = Guid.NewGuid().ToString("N").Substring(0, 10)

    Public Sub New()
        ' Tests that switch to company 6002 to check filtering need no cleanup, because the next
        ' instance sets 6001 again.
        CommonDAL.gCompId = 6001 : CommonDAL.gYearId = 1 : CommonDAL.gLogId = 1
    End Sub

    ''' <summary>
    ''' Arguments are taken as pairs of start date and GST with CESS 0. Rates(#7/1/2017#, 5D,
    ''' #1/1/2022#, 12D) gives two rows, and Rates() gives an empty table.
    ''' </summary>
    Private Shared Function Rates(ParamArray r() As Object) As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("From_Date", GetType(Date)) : dt.Columns.Add("Gst", GetType(Decimal)) : dt.Columns.Add("CESS", GetType(Decimal))
        For i As Integer = 0 To r.Length - 1 Step 2
            dt.Rows.Add(r(i), r(i + 1), 0D)
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Base GST is 18 and the opening balance 10. The per-test UQC lets the UQC test find it.
    ''' </summary>
    Private Function NewItem(name As String, rates As DataTable) As M_Item_Model
        Return New M_Item_Model With {.Item_Name = name, .Item_Code = name, .Gst = 18, .Opn_Bal = 10, .UQC = "U" & Tag,
            .Rate_Formula = "QTY*RATE", .Is_Active = True, ._Dt_Detail = rates}
    End Function

    ' A transaction line of the item for party 6001 in the book, written with SQL; returns its D_VNO.
    Private Shared Function Line(item As Integer, book As Integer, qty As Decimal, rate As Decimal, remark As String) As Integer
        Dim p = {New SqlParameter("@b", book), New SqlParameter("@i", item), New SqlParameter("@q", qty),
            New SqlParameter("@r", rate), New SqlParameter("@m", remark)}
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.Text, "INSERT INTO M_Trans (BOOKVNO, ACCODE, COMPCODE, YEARID) VALUES (@b, 6001, 6001, 1)", p)
        ' The line is attached to the highest VNO of company 6001, which is the header just
        ' inserted above.
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.Text, "INSERT INTO D_Trans (TRANVNO, QUALVNO, QTY, RATE, REMARK1) SELECT MAX(VNO), @i, @q, @r, @m FROM M_Trans WHERE COMPCODE = 6001", p)
        Return CInt(CommonTests.Query("SELECT MAX(D_VNO) FROM D_Trans").Rows(0)(0))
    End Function

    <Fact>
    Public Sub InsertUpdateAndDeleteKeepTheGstLines()
        Dim m As M_Item_Model = NewItem("I" & Tag, Rates(#7/1/2017#, 5D))
        Dim id As Integer = CInt(New M_Item().Insert(m))
        Dim rows As DataTable = M_Item.GetDataTable(" AND M_Item.Item_Code='I" & Tag & "'")
        Assert.Equal(id, CInt(rows.Rows(0)("Item_Id")))
        ' Update replaces the GST lines with the new table, so the item then has two.
        m.Item_Id = id : m.Item_Name = "J" & Tag : m._Dt_Detail = Rates(#7/1/2017#, 5D, #1/1/2022#, 12D)
        Assert.Equal(id, CInt(New M_Item().Update(m)))
        Assert.Equal("J" & Tag, M_Item.GetDataTable(" AND M_Item.Item_Id=" & id).Rows(0)("Item_Name"))
        Assert.Equal(2L, CommonTests.Query("SELECT COUNT(*) FROM M_Item_GST WHERE Item_Id=@i", New SqlParameter("@i", id)).Rows(0)(0))
        CommonDAL.gCompId = 6002
        ' Under another company the item is hidden and still exists, as the following Delete
        ' shows.
        Assert.Equal(0, M_Item.GetDataTable(" AND M_Item.Item_Id=" & id).Rows.Count)
        Assert.Equal(1, M_Item.Delete(id))
        ' A second delete finds nothing and returns 0; the first one also removed the GST lines.
        Assert.Equal(0, M_Item.Delete(id))
        Assert.Equal(0L, CommonTests.Query("SELECT COUNT(*) FROM M_Item_GST WHERE Item_Id=@i", New SqlParameter("@i", id)).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub GstRateIsTheOneInForceOnTheDate()
        ' The rates are given newest first, so the lookup does not depend on their order.
        Dim id As Integer = CInt(New M_Item().Insert(NewItem("G" & Tag, Rates(#1/1/2022#, 12D, #7/1/2017#, 5D))))
        ' Before the first start date the item's base rate of 18 applies. 5 holds through 31
        ' December 2021 and 12 from 1 January 2022. The date strings come in several formats.
        Assert.Equal(18D, CDec(M_Item.GetGSTTable(id, "06/30/2017").Rows(0)("Gst")))
        Assert.Equal(5D, CDec(M_Item.GetGSTTable(id, "Dec 31 2021").Rows(0)("Gst")))
        Assert.Equal(12D, CDec(M_Item.GetGSTTable(id, "20220101").Rows(0)("Gst")))
        ' GetRateFormula returns the formula together with the GST in force, 5 on 12 December
        ' 2020.
        Dim f As DataRow = M_Item.GetRateFormula(id, "12/12/2020").Rows(0)
        Assert.Equal("QTY*RATE", f("Rate_Formula"))
        Assert.Equal(5D, CDec(f("Gst")))
    End Sub

    <Fact>
    Public Sub MultyInsertAndUpdateChangeOnlyTheCompanysItems()
        Dim dt As New DataTable()
        For Each c As String In {"Item_Name", "Item_Code", "Item_Group_Id", "Unit_Id", "HSN_No", "Gst", "Purchase_Rate", "Sale_Rate"}
            dt.Columns.Add(c)
        Next
        dt.Rows.Add("A" & Tag, "A" & Tag, 0, 0, "5407", 5, 1, 2) : dt.Rows.Add("B" & Tag, "B" & Tag, 0, 0, "5407", 5, 1, 2)
        ' All columns are untyped; MultyItemInsert returns the number of rows added.
        Assert.Equal(2L, New M_Item().MultyItemInsert(New M_Item_Model With {._Dt_Detail = dt}))
        Dim id As Integer = CInt(M_Item.GetDataTable(" AND M_Item.Item_Code='A" & Tag & "'").Rows(0)("Item_Id"))
        ' The update table has the same columns with Item_Id moved to the front.
        dt.Clear() : dt.Columns.Add("Item_Id").SetOrdinal(0)
        dt.Rows.Add(id, "C" & Tag, "A" & Tag, 0, 0, "5407", 12, 1, 2)
        CommonDAL.gCompId = 6002
        ' Under company 6002 the 6001 item is not changed, giving 0 rows; under 6001 exactly one
        ' row changes.
        Assert.Equal(0L, New M_Item().M_Item_Multy_Update(New M_Item_Model With {._Dt_Detail = dt}))
        CommonDAL.gCompId = 6001
        Assert.Equal(1L, New M_Item().M_Item_Multy_Update(New M_Item_Model With {._Dt_Detail = dt}))
        Dim r As DataRow = M_Item.GetDataTable(" AND M_Item.Item_Id=" & id).Rows(0)
        Assert.Equal("C" & Tag, r("Item_Name"))
        Assert.Equal(12D, CDec(r("Gst")))
    End Sub

    <Fact>
    Public Sub PopupsListGroupsUqcAndItemsWithGstAndStock()
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.Text, "INSERT INTO M_Item_Group (Item_Group_Name) VALUES (@n)", New SqlParameter("@n", "Q" & Tag))
        Assert.Equal(1, M_Item.POPup_QualityGROUP(" AND Item_Group_Name='Q" & Tag & "'").Rows.Count)
        Dim id As Integer = CInt(New M_Item().Insert(NewItem("P" & Tag, Rates(#1/1/2022#, 12D))))
        Assert.Equal(1, M_Item.GetUQC("").Select("UQC_Name='U" & Tag & "'").Length)
        ' LAST_INSERT_ID gives the id of the first row of a multi-row insert, so pur is the
        ' PURCHASE book and pur + 1 is taken as the SALE book.
        Dim pur As Integer = CommonTests.NewId("INSERT INTO Book_Setting (Book_Type) VALUES ('PURCHASE'), ('SALE')")
        Line(id, pur, 7D, 1D, "") : Dim sold As Integer = Line(id, pur + 1, 3D, 1D, "")
        Dim r As DataRow = M_Item.POPup_Quality(" AND i.Item_Id=" & id, 0, 0, 0, 0, 0, 0, "2022-06-01").Rows(0)
        Assert.Equal(12D, CDec(r("Gst")))
        ' Stock is the opening 10 plus 7 bought minus 3 sold, which is 14.
        Assert.Equal(14D, CDec(r("Stock")))
        ' Passing the sold line's D_VNO gives 17, 10 plus 7, so that line is left out of the
        ' stock.
        Assert.Equal(17D, CDec(M_Item.POPup_Quality(" AND i.Item_Id=" & id, 0, 0, 0, 0, sold, 0, "2022-06-01").Rows(0)("Stock")))
        ' A 99 in the third argument gives 10, the opening balance with neither line counted.
        Assert.Equal(10D, CDec(M_Item.POPup_Quality(" AND i.Item_Id=" & id, 0, 99, 0, 0, 0, 0, "2022-06-01").Rows(0)("Stock")))
        ' The filter text goes into the SQL unchanged, so a malformed one raises SqlException.
        Assert.Throws(Of SqlException)(Function() M_Item.POPup_Quality(" AND i.Item_Id=x", 0, 0, 0, 0, 0, 0, "2022-06-01"))
    End Sub

    <Fact>
    Public Sub ColourSizeDesignAndLocationPopupsGiveEachRowItsStock()
        Dim id As Integer = CInt(New M_Item().Insert(NewItem("S" & Tag, Rates())))
        Dim color As Long = New M_ColorMaster().Insert(New M_ColorMaster_Model With {.Color_Name = "C" & Tag, .Company_Id = 6001})
        Dim size As Long = New M_Size().Insert(New M_Size_Model With {.Size_Name = "S" & Tag})
        Dim design As Long = New M_DesignMaster().Insert(New M_DesignMaster_Model With {.Design_Name = "D" & Tag, .Company_Id = 6001})
        Dim loc As Long = New M_LocationMaster().Insert(New M_LocationMaster_Model With {.Location_Name = "L" & Tag, .Company_Id = 6001, .LGST_TIN_NO = "", .LAddress1 = "", .LPin_No = ""})
        Dim pur As Integer = CommonTests.NewId("INSERT INTO Book_Setting (Book_Type) VALUES ('PURCHASE'), ('SALE')")
        Dim bought As Integer = Line(id, pur, 7D, 1D, ""), sold As Integer = Line(id, pur + 1, 3D, 1D, "")
        ' Both lines get the same colour, size and design, and their headers the same location.
        CommonTests.Execute("UPDATE D_Trans d JOIN M_Trans m ON m.VNO = d.TRANVNO SET d.COLOVNO=@p2, d.SIZEVNO=@p3, d.DESIGNVNO=@p4, m.LOCATVNO=@p5 " &
            "WHERE d.D_VNO IN (@p0, @p1)", bought, sold, color, size, design, loc)
        Dim stock = Function(t As DataTable) CDec(t.Rows(0)("Stock"))
        ' These popups give 4, 7 bought minus 3 sold, without the opening 10. Leaving out the sold
        ' line gives 7.
        Assert.Equal(4D, stock(M_ColorMaster.POPup_Color(" AND Color_Id=" & color, id, loc, 0, size, 0, 0, "")))
        Assert.Equal(7D, stock(M_Size.POPup_Size(" AND Size_Id=" & size, id, 0, color, 0, sold, 0, "")))
        Assert.Equal(4D, stock(M_DesignMaster.POPup_Design(" AND Design_Id=" & design, id, loc, 0, 0, 0, 0, "")))
        ' A size no line carries, or another item id, gives 0.
        Assert.Equal(0D, stock(M_DesignMaster.POPup_Design(" AND Design_Id=" & design, id, loc, 0, CInt(size) + 1, 0, 0, "")))
        Assert.Equal(4D, stock(M_LocationMaster.POPup_Location(" AND Location_Id=" & loc, id, 0, color, size, 0, 0, "")))
        Assert.Equal(0D, stock(M_LocationMaster.POPup_Location(" AND Location_Id=" & loc, id + 1, 0, 0, 0, 0, 0, "")))
    End Sub

    <Fact>
    Public Sub PartyLastDetailIsTheLatestLine()
        Dim id As Integer = CInt(New M_Item().Insert(NewItem("L" & Tag, Rates())))
        Line(id, 6001, 1D, 100D, "old") : Line(id, 6001, 1D, 120D, "new")
        ' Of two lines for the same party and item, the later one is returned, with rate 120 and
        ' remark new.
        Dim r As DataRow = M_Item.GetPartyLast_Detail(6001, id, 6001).Rows(0)
        Assert.Equal(120D, CDec(r("RATE")))
        Assert.Equal("new", r("REMARK1"))
    End Sub
End Class
