' The simple masters (issue 4) through src/, in companies 4001-4099.
Public Class MastersTests
    ''' <summary>
    ''' D is the date for batch and beam records. G is the same date as text, passed to the popup
    ''' calls.
    ''' </summary>
    Private Shared ReadOnly D As Date = #4/1/2026#
    Private Const G As String = "2026-04-01"

    ''' <summary>
    ''' CommonDAL's company, year and log ids are Shared fields that the masters read. A value set
    ''' by one test stays for the next until changed, so tests that depend on the company call
    ''' Session first.
    ''' </summary>
    Private Shared Sub Session(comp As Integer)
        CommonDAL.gCompId = comp : CommonDAL.gYearId = 4001 : CommonDAL.gLogId = 4001
    End Sub

    ''' <summary>
    ''' One Random shared by every call, so successive tags are drawn from a single sequence.
    ''' </summary>
    Private Shared ReadOnly Rnd As New Random()

    ' Digits new at each run, for names and numbers no other row has.
    Private Shared Function Tag() As String
        ' Next excludes its upper bound, so this is always six digits (100000 to 999998). That
        ' lets the beam tests pass Tag() through CInt.
        Return Rnd.Next(100000, 999999).ToString()
    End Function

    ' The job of a master: insert keys t1 and t2, find both by the key column col (table.column),
    ' change t1's key to t3, remove t2.
    Private Shared Sub Job(ins As Func(Of String, Long), upd As Func(Of Long, String, Long), del As Func(Of Integer, Integer),
                           getData As Func(Of String, DataTable), col As String, t As String)
        ' getData receives the filter with its leading " AND ". LIKE t% matches t1, t2 and t3, but
        ' not rows whose tag has other digits.
        Dim find As Func(Of DataTable) = Function() getData(" AND " & col & " LIKE '" & t & "%'")
        Dim a As Long = ins(t & "1"), b As Long = ins(t & "2")
        ' Both ids must be positive, and the second insert must get a larger id than the first.
        Assert.True(a > 0 AndAlso b > a)
        Assert.Equal(2, find().Rows.Count)
        ' Update returns the id of the record it changed.
        Assert.Equal(a, upd(a, t & "3"))
        ' Delete takes an Integer, so the Long id is narrowed with CInt. It returns the number of
        ' rows removed.
        Assert.Equal(1, del(CInt(b)))
        Dim dt As DataTable = find()
        Assert.Equal(1, dt.Rows.Count)
        ' Splitting on "." drops the table prefix. For example, "M_Area.Area_Name" gives
        ' "Area_Name", the column's name in the result.
        Assert.Equal(t & "3", dt.Rows(0)(col.Split("."c)(1)).ToString())
    End Sub

    <Fact>
    Public Sub AreaJob()
        Job(Function(k) New M_Area().Insert(New M_Area_Model With {.Area_Name = k, .IsActive = True}),
            Function(id, k) New M_Area().Update(New M_Area_Model With {.Area_Id = CInt(id), .Area_Name = k}),
            AddressOf M_Area.Delete, AddressOf M_Area.GetDataTable, "M_Area.Area_Name", "Ms" & Tag())
    End Sub

    <Fact>
    Public Sub CityJob()
        ' State_Id and Country_Id are set to 1 on insert only. Update changes just the name.
        Job(Function(k) New M_City().Insert(New M_City_Model With {.City_Name = k, .State_Id = 1, .Country_Id = 1}),
            Function(id, k) New M_City().Update(New M_City_Model With {.City_Id = CInt(id), .City_Name = k}),
            AddressOf M_City.Delete, AddressOf M_City.GetDataTable, "M_City.City_Name", "Ms" & Tag())
    End Sub

    <Fact>
    Public Sub StateJob()
        Job(Function(k) New M_State().Insert(New M_State_Model With {.State_Name = k, .State_Code = "24", .Is_Active = True}),
            Function(id, k) New M_State().Update(New M_State_Model With {.State_Id = CInt(id), .State_Name = k, .State_Code = "27"}),
            AddressOf M_State.Delete, AddressOf M_State.GetDataTable, "M_State.State_Name", "Ms" & Tag())
    End Sub

    <Fact>
    Public Sub CountryJob()
        Job(Function(k) New M_Country().Insert(New M_Country_Model With {.Country_Name = k}),
            Function(id, k) New M_Country().Update(New M_Country_Model With {.Country_Id = CInt(id), .Country_Name = k}),
            AddressOf M_Country.Delete, AddressOf M_Country.GetDataTable, "M_Country.Country_Name", "Ms" & Tag())
    End Sub

    <Fact>
    Public Sub UnitJob()
        Job(Function(k) New M_Unit().Insert(New M_Unit_Model With {.Unit_Name = k, .Is_Rate = True}),
            Function(id, k) New M_Unit().Update(New M_Unit_Model With {.Unit_Id = CInt(id), .Unit_Name = k}),
            AddressOf M_Unit.Delete, AddressOf M_Unit.GetDataTable, "M_Unit.Unit_Name", "Ms" & Tag())
    End Sub

    <Fact>
    Public Sub SizeJob()
        ' Length, Width and Quantity are given on insert. Update passes only the name and a new
        ' Length.
        Job(Function(k) New M_Size().Insert(New M_Size_Model With {.Size_Name = k, .Length = 1.5, .Width = 2, .Quantity = 3}),
            Function(id, k) New M_Size().Update(New M_Size_Model With {.Size_Id = CInt(id), .Size_Name = k, .Length = 2}),
            AddressOf M_Size.Delete, AddressOf M_Size.GetDataTable, "M_Size.Size_Name", "Ms" & Tag())
    End Sub

    <Fact>
    Public Sub ColorJob()
        ' Color, design, brand, location and ledger group models carry Company_Id themselves.
        Job(Function(k) New M_ColorMaster().Insert(New M_ColorMaster_Model With {.Color_Name = k, .Company_Id = 4001}),
            Function(id, k) New M_ColorMaster().Update(New M_ColorMaster_Model With {.Color_Id = CInt(id), .Color_Name = k, .Company_Id = 4001}),
            AddressOf M_ColorMaster.Delete, AddressOf M_ColorMaster.GetDataTable, "M_ColorMaster.Color_Name", "Ms" & Tag())
    End Sub

    <Fact>
    Public Sub DesignJob()
        Job(Function(k) New M_DesignMaster().Insert(New M_DesignMaster_Model With {.Design_Name = k, .Company_Id = 4001}),
            Function(id, k) New M_DesignMaster().Update(New M_DesignMaster_Model With {.Design_Id = CInt(id), .Design_Name = k, .Company_Id = 4001}),
            AddressOf M_DesignMaster.Delete, AddressOf M_DesignMaster.GetDataTable, "M_DesignMaster.Design_Name", "Ms" & Tag())
    End Sub

    <Fact>
    Public Sub BrandJob()
        Job(Function(k) New M_BrandMaster().Insert(New M_BrandMaster_Model With {.Brand_Name = k, .Company_Id = 4001}),
            Function(id, k) New M_BrandMaster().Update(New M_BrandMaster_Model With {.Brand_Id = CInt(id), .Brand_Name = k, .Company_Id = 4001}),
            AddressOf M_BrandMaster.Delete, AddressOf M_BrandMaster.GetDataTable, "M_BrandMaster.Brand_Name", "Ms" & Tag())
    End Sub

    <Fact>
    Public Sub BatchJob()
        ' ExpDate is a year after MfgDate on insert. Update sets both to D.
        Job(Function(k) New M_Batch().Insert(New M_Batch_Model With {.Batch_Name = k, .MfgDate = D, .ExpDate = D.AddYears(1)}),
            Function(id, k) New M_Batch().Update(New M_Batch_Model With {.Batch_Id = CInt(id), .Batch_Name = k, .MfgDate = D, .ExpDate = D}),
            AddressOf M_Batch.Delete, AddressOf M_Batch.GetDataTable, "M_Batch.Batch_Name", "Ms" & Tag())
    End Sub

    <Fact>
    Public Sub MachineJob()
        Job(Function(k) New M_Machine().Insert(New M_Machine_Model With {.Machine_Name = k, .Khata_Id = 1}),
            Function(id, k) New M_Machine().Update(New M_Machine_Model With {.Machine_Id = CInt(id), .Machine_Name = k}),
            AddressOf M_Machine.Delete, AddressOf M_Machine.GetDataTable, "M_Machine.Machine_Name", "Ms" & Tag())
    End Sub

    <Fact>
    Public Sub LocationJob()
        ' Insert gives a GST number, address and PIN. Update blanks the GST number and PIN and
        ' changes the address.
        Job(Function(k) New M_LocationMaster().Insert(New M_LocationMaster_Model With {.Location_Name = k, .LGST_TIN_NO = "24AAAAA0000A1Z5", .LAddress1 = "a", .LPin_No = "395003", .Company_Id = 4001}),
            Function(id, k) New M_LocationMaster().Update(New M_LocationMaster_Model With {.Location_Id = CInt(id), .Location_Name = k, .LGST_TIN_NO = "", .LAddress1 = "b", .LPin_No = "", .Company_Id = 4001}),
            AddressOf M_LocationMaster.Delete, AddressOf M_LocationMaster.GetDataTable, "M_LocationMaster.Location_Name", "Ms" & Tag())
    End Sub

    <Fact>
    Public Sub ItemGroupJob()
        Job(Function(k) New M_Item_Group().Insert(New M_Item_Group_Model With {.Item_Group_Name = k, .Item_Group_Type = 1}),
            Function(id, k) New M_Item_Group().Update(New M_Item_Group_Model With {.Item_Group_Id = CInt(id), .Item_Group_Name = k, .Barcode = True}),
            AddressOf M_Item_Group.Delete, AddressOf M_Item_Group.GetDataTable, "M_Item_Group.Item_Group_Name", "Ms" & Tag())
    End Sub

    <Fact>
    Public Sub LedgerGroupJob()
        Job(Function(k) New M_LedgerGroupMaster().Insert(New M_LedgerGroupMaster_Model With {.LedgerGroup_Name = k, .Company_Id = 4001}),
            Function(id, k) New M_LedgerGroupMaster().Update(New M_LedgerGroupMaster_Model With {.LedgerGroup_Id = CInt(id), .LedgerGroup_Name = k, .Company_Id = 4001}),
            AddressOf M_LedgerGroupMaster.Delete, AddressOf M_LedgerGroupMaster.GetDataTable, "M_LedgerGroupMaster.LedgerGroup_Name", "Ms" & Tag())
    End Sub

    ' A kit's item lines: columns Item_Id, Qty, in that order.
    Private Shared Function Lines(ParamArray itemQty() As Integer) As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("Item_Id", GetType(Integer)) : dt.Columns.Add("Qty", GetType(Decimal))
        ' Values are read in pairs (item id, quantity). An odd count throws at itemQty(i + 1), and
        ' no arguments gives an empty lines table.
        For i As Integer = 0 To itemQty.Length - 1 Step 2
            dt.Rows.Add(itemQty(i), itemQty(i + 1))
        Next
        Return dt
    End Function

    <Fact>
    Public Sub KitJob()
        ' The kit model has no company field. Kits take CommonDAL.gCompId, which Session sets
        ' here.
        Session(4001)
        ' Insert stores one line of item 1, qty 1. Update sends item 1, qty 2, so the lines are
        ' rewritten along with the name.
        Job(Function(k) New Kit_Master().Insert(New Kit_Master_Model With {.Kit_Name = k, ._Dt_Detail = Lines(1, 1)}),
            Function(id, k) New Kit_Master().Update(New Kit_Master_Model With {.Kit_id = CInt(id), .Kit_Name = k, ._Dt_Detail = Lines(1, 2)}),
            AddressOf Kit_Master.Delete, AddressOf Kit_Master.GetDataTable, "Kit_Master.Kit_Name", "Ms" & Tag())
    End Sub

    Private Shared Function Beam(bNo As String, Optional id As Long = 0) As M_BeamMaster_Model
        ' B_NO is an Integer, so bNo must be all digits or CInt throws. id is 0 for an insert, and
        ' Update passes the id Insert returned.
        Return New M_BeamMaster_Model With {.B_id = CInt(id), .B_NO = CInt(bNo), .Type = 1, .EDATE = D, .LoadDate = D, .Meter = 120.5, .Taka = 4, .Quality_Id = 1}
    End Function

    Private Shared Function Unload(bNo As String, Optional id As Long = 0) As M_BeamUnloadMaster_Model
        Return New M_BeamUnloadMaster_Model With {.B_U_id = CInt(id), .B_NO = CInt(bNo), .unloaddate = D, .LoadDate = D, .Machine_Id = 1}
    End Function

    <Fact>
    Public Sub BeamJob()
        Session(4001)
        ' Beam numbers are numeric, so the key is Tag() alone without "Ms". For example, tag
        ' 123456 gives beams 1234561 and 1234562, then 1234563 after the update.
        Job(Function(k) New M_BeamMaster().Insert(Beam(k)), Function(id, k) New M_BeamMaster().Update(Beam(k, id)),
            AddressOf M_BeamMaster.Delete, AddressOf M_BeamMaster.GetDataTable, "M_BeamMaster.B_NO", Tag())
    End Sub

    <Fact>
    Public Sub BeamUnloadJob()
        Session(4001)
        Job(Function(k) New M_BeamUnloadMaster().Insert(Unload(k)), Function(id, k) New M_BeamUnloadMaster().Update(Unload(k, id)),
            AddressOf M_BeamUnloadMaster.Delete, AddressOf M_BeamUnloadMaster.GetDataTable, "M_BeamUnloadMaster.B_NO", Tag())
    End Sub

    Private Shared Function AddLess(remarks As String, Optional id As Long = 0) As AddLessCommision_Model
        ' Remarks is the key that Job finds and changes. The other fields are fixed values.
        Return New AddLessCommision_Model With {.Entry_Id = CInt(id), .Remarks = remarks, .Book_Type = 1, .Party_Id = 1, .ADDP1 = 2.5, .Commission = 1.25, .Is_Active = True}
    End Function

    <Fact>
    Public Sub AddLessCommisionJob()
        Session(4001)
        ' The key column is M_Add_Less_Comm_Set.Remarks. The results are read from that table, not
        ' from one named after the class.
        Job(Function(k) New AddLessCommision().Insert(AddLess(k)), Function(id, k) New AddLessCommision().Update(AddLess(k, id)),
            AddressOf AddLessCommision.Delete, AddressOf AddLessCommision.GetDataTable, "M_Add_Less_Comm_Set.Remarks", "Ms" & Tag())
    End Sub

    <Fact>
    Public Sub GetMaxNoGivesTheNumberTheNextRecordTakes()
        ' GetMaxNo gives the id the next insert takes. Inserting with that id returns it, and the
        ' next GetMaxNo is one higher. For example, n = 12 inserts as 12, then GetMaxNo gives 13.
        Dim n As Integer = M_Unit.GetMaxNo()
        Assert.Equal(CLng(n), New M_Unit().Insert(New M_Unit_Model With {.Unit_Id = n, .Unit_Name = "Ms"}))
        Assert.Equal(n + 1, M_Unit.GetMaxNo())
        ' Each block deletes its row, so the next run's GetMaxNo starts from the same number
        ' again.
        M_Unit.Delete(n)
        n = M_Size.GetMaxNo()
        Assert.Equal(CLng(n), New M_Size().Insert(New M_Size_Model With {.Size_Id = n, .Size_Name = "Ms"}))
        Assert.Equal(n + 1, M_Size.GetMaxNo())
        M_Size.Delete(n)
        n = M_Batch.GetMaxNo()
        Assert.Equal(CLng(n), New M_Batch().Insert(New M_Batch_Model With {.Batch_Id = n, .Batch_Name = "Ms", .MfgDate = D, .ExpDate = D}))
        Assert.Equal(n + 1, M_Batch.GetMaxNo())
        M_Batch.Delete(n)
        n = M_Item_Group.GetMaxNo()
        Assert.Equal(CLng(n), New M_Item_Group().Insert(New M_Item_Group_Model With {.Item_Group_Id = n, .Item_Group_Name = "Ms"}))
        Assert.Equal(n + 1, M_Item_Group.GetMaxNo())
        M_Item_Group.Delete(n)
    End Sub

    <Fact>
    Public Sub GetVoucherNoGivesTheNextBeamNumberOfTheCompanyAndYear()
        Session(4002)
        ' sp limits the count to company 4002, and the year comes from CommonDAL.gYearId.
        Dim sp As String = " AND M_BeamMaster.COMPCODE=4002", n As Integer = M_BeamMaster.GetVoucherNo(sp)
        Dim id As Long = New M_BeamMaster().Insert(Beam(n.ToString()))
        Assert.Equal(n + 1, M_BeamMaster.GetVoucherNo(sp))
        CommonDAL.gYearId = 4002
        ' No beam exists in year 4002, so numbering there starts at 1.
        Assert.Equal(1, M_BeamMaster.GetVoucherNo(sp))
        ' Delete works by id, so the beam is removed even though gYearId has moved on.
        M_BeamMaster.Delete(CInt(id))
        ' Unloads are numbered the same way, with sp now naming M_BeamUnloadMaster's company
        ' column.
        sp = " AND M_BeamUnloadMaster.COMPCODE=4002" : n = M_BeamUnloadMaster.GetVoucherNo(sp)
        id = New M_BeamUnloadMaster().Insert(Unload(n.ToString()))
        Assert.Equal(n + 1, M_BeamUnloadMaster.GetVoucherNo(sp))
        M_BeamUnloadMaster.Delete(CInt(id))
    End Sub

    <Fact>
    Public Sub KitLinesComeBackFromGetKitDetailAndAreReplacedOnUpdate()
        Session(4003)
        Dim kit As New Kit_Master_Model With {.Kit_Name = "MsKit", ._Dt_Detail = Lines(7, 2, 8, 5)}
        kit.Kit_id = CInt(New Kit_Master().Insert(kit))
        ' sp filters GET_Kit_Detail to this kit's lines.
        Dim sp As String = " AND Kit_id=" & kit.Kit_id, dt As DataTable = Kit_Master.GET_Kit_Detail(sp)
        Dim got As String = ""
        ' Writes "item:qty " for each line in the order returned. Qty goes through CInt, so a
        ' decimal 2 shows as "2".
        For Each r As DataRow In dt.Rows : got &= r("Item_Id") & ":" & CInt(r("Qty")) & " " : Next
        ' The lines come back in the order they were inserted: item 7 with 2, then item 8 with 5.
        Assert.Equal("7:2 8:5 ", got)
        kit._Dt_Detail = Lines(9, 4)
        ' Update replaces the lines, so 7 and 8 are gone and only item 9 remains.
        Call New Kit_Master().Update(kit)
        dt = Kit_Master.GET_Kit_Detail(sp)
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(9, CInt(dt.Rows(0)("Item_Id")))
        Assert.Equal(1, Kit_Master.Delete(kit.Kit_id))
        ' Reads Kit_Detail directly to show that Delete also removed the kit's lines.
        Dim left As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.Text, "SELECT Item_Id FROM Kit_Detail WHERE Kit_id=@k", New SqlParameter("@k", kit.Kit_id)).Tables(0)
        Assert.Equal(0, left.Rows.Count)
    End Sub

    <Fact>
    Public Sub PopupsListWhatSearchParamPicks()
        Session(4001)
        Dim t As String = "Ms" & Tag()
        Dim u As Long = New M_Unit().Insert(New M_Unit_Model With {.Unit_Name = t & "1"})
        Call New M_Unit().Insert(New M_Unit_Model With {.Unit_Name = t & "2"})
        ' The other arguments are zeros and the date G. Only the search text picks which unit is
        ' listed, here the one named t1 and not t2.
        Dim dt As DataTable = M_Unit.POPup_UNIT(" AND Unit_Name='" & t & "1'", 0, 0, 0, 0, 0, 0, G)
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(u, CLng(dt.Rows(0)("Unit_Id")))
        Call New M_Size().Insert(New M_Size_Model With {.Size_Name = t & "1"})
        Assert.Equal(1, M_Size.POPup_Size(" AND Size_Name LIKE '" & t & "%'", 0, 0, 0, 0, 0, 0, G).Rows.Count)
        ' A kit can be inserted with an empty lines table.
        Call New Kit_Master().Insert(New Kit_Master_Model With {.Kit_Name = t & "1", ._Dt_Detail = Lines()})
        Assert.Equal(1, Kit_Master.POPup_KIT(" AND Kit_Name LIKE '" & t & "%'").Rows.Count)
    End Sub

    <Fact>
    Public Sub CallsThatSendTheCompanyListOnlyItsRecords()
        Dim t As String = "Ms" & Tag()
        ' The same names, with the company appended, are inserted in 4004 and then 4005. After the
        ' loop, the session stays on company 4005.
        For Each c As Integer In {4004, 4005}
            Session(c)
            Call New M_ColorMaster().Insert(New M_ColorMaster_Model With {.Color_Name = t & c, .Company_Id = c})
            Call New M_DesignMaster().Insert(New M_DesignMaster_Model With {.Design_Name = t & c, .Company_Id = c})
            Call New M_BrandMaster().Insert(New M_BrandMaster_Model With {.Brand_Name = t & c, .Company_Id = c})
            Call New M_LocationMaster().Insert(New M_LocationMaster_Model With {.Location_Name = t & c, .Company_Id = c})
            Call New Kit_Master().Insert(New Kit_Master_Model With {.Kit_Name = t & c, ._Dt_Detail = Lines(c, 1)})
            Call New AddLessCommision().Insert(AddLess(t & c))
        Next
        ' String.Format puts each list's name column into {0}.
        Dim w As String = " AND {0} LIKE '" & t & "%'"
        Dim lists As DataTable() = {
            M_ColorMaster.POPup_Color(String.Format(w, "Color_Name"), 0, 0, 0, 0, 0, 0, G),
            M_DesignMaster.POPup_Design(String.Format(w, "Design_Name"), 0, 0, 0, 0, 0, 0, G),
            M_BrandMaster.POPup_Brand(String.Format(w, "Brand_Name"), 0, 0, 0, 0, 0, 0, G),
            M_LocationMaster.POPup_Location(String.Format(w, "Location_Name"), 0, 0, 0, 0, 0, 0, G),
            Kit_Master.GetDataTable(String.Format(w, "Kit_Name")),
            Kit_Master.GET_Kit_Detail(String.Format(w, "Kit_Name")),
            AddLessCommision.GetDataTable(String.Format(w, "Remarks"))}
        For Each dt As DataTable In lists
            Assert.Equal(1, dt.Rows.Count)
            ' Each call should see only the row of company 4005, which is the one whose values
            ' include the name ending in 4005.
            Assert.Contains(t & "4005", String.Join("|", dt.Rows(0).ItemArray))
        Next
    End Sub

    <Fact>
    Public Sub DeleteOfAnIdThatDoesNotExistGivesZero()
        ' The same 18 Delete methods that the Job tests use.
        For Each del As Func(Of Integer, Integer) In New Func(Of Integer, Integer)() {
                AddressOf M_Area.Delete, AddressOf M_City.Delete, AddressOf M_State.Delete, AddressOf M_Country.Delete,
                AddressOf M_Unit.Delete, AddressOf M_Size.Delete, AddressOf M_ColorMaster.Delete, AddressOf M_DesignMaster.Delete,
                AddressOf M_BrandMaster.Delete, AddressOf M_Batch.Delete, AddressOf M_Machine.Delete, AddressOf M_LocationMaster.Delete,
                AddressOf M_Item_Group.Delete, AddressOf M_LedgerGroupMaster.Delete, AddressOf Kit_Master.Delete,
                AddressOf M_BeamMaster.Delete, AddressOf M_BeamUnloadMaster.Delete, AddressOf AddLessCommision.Delete}
            ' -4001 is an id no insert hands out, since Job requires ids to be positive. Each
            ' Delete must report 0 rows removed.
            Assert.Equal(0, del(-4001))
        Next
    End Sub
End Class
