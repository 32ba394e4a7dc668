''' <summary>
''' Checks Util_LayoutDAL against the database, one form and grid per test. Each test makes fresh
''' users with NewUser, stores grid layouts through Save, then reads them back with GetLayouts,
''' RestoreLayoutFromDatabase and DeleteLayout. FormName differs for each test instance, so each
''' test sees only its own layouts and can assert exact row counts.
''' </summary>
Public Class LayoutTests
    ''' <summary>
    ''' A new GUID for each test instance. ToString("N") gives 32 hex digits with no dashes.
    ''' </summary>
    Private ReadOnly FormName As String = "frm" & Guid.NewGuid().ToString("N")

    Private Shared Function NewUser(fullName As String) As Integer
        Return CommonTests.NewId("INSERT INTO M_Users (User_Name, Full_Name, IsActive) VALUES (@p0, @p0, 1)", fullName)
    End Function

    Private Sub Save(user As Integer, name As String, isShared As Boolean, isDefault As Boolean, bytes As Byte())
        ' The bytes reach SaveLayout as a stream. The stream is disposed once the call returns.
        Using ms As New MemoryStream(bytes)
            Call New Util_LayoutDAL(FormName, "Grid", user).SaveLayout(name, user, isShared, isDefault, ms, False, 1)
        End Using
    End Sub

    <Fact>
    Public Sub SavedLayoutsAreListedWithTheUsersNameDefaultFirst()
        Dim user As Integer = NewUser("Layout Owner " & FormName)
        Save(user, "Plain", False, False, {1})
        Save(user, "Main", False, True, {2})
        ' Saving "Plain" again for the same user is expected to replace the first one, so only two
        ' rows are listed.
        Save(user, "Plain", False, False, {3})
        Dim rows As DataTable = New Util_LayoutDAL(FormName, "Grid", user).GetLayouts().Tables(0)
        Assert.Equal(2, rows.Rows.Count)
        ' "Main" was saved as the default, so it comes first even though "Plain" was saved before
        ' it.
        Assert.Equal("Main", rows.Rows(0)("LayoutName"))
        Assert.Equal("Layout Owner " & FormName, rows.Rows(0)("UserName"))
        Assert.False(CBool(rows.Rows(0)("Selected")))
    End Sub

    <Fact>
    Public Sub GetLayoutsTrueAddsTheDefaultRowAndSharedLayoutsOfOthers()
        Dim user As Integer = NewUser("Reader " & FormName)
        Dim other As Integer = NewUser("Sharer " & FormName)
        Save(user, "Main", False, True, {1})
        Save(other, "Shared", True, False, {2})
        Save(other, "Private", False, False, {3})
        ' With True, a "[Default]" row with Id -1 is added first, then the user's own layouts,
        ' then other users' shared layouts. The sharer's unshared "Private" layout is left out.
        Dim rows As DataTable = New Util_LayoutDAL(FormName, "Grid", user).GetLayouts(True).Tables(0)
        Dim names As String() = rows.Rows.Cast(Of DataRow)().Select(Function(r) r("LayoutName").ToString()).ToArray()
        Assert.Equal({"[Default]", "Main", "Shared"}, names)
        Assert.Equal(-1, CInt(rows.Rows(0)("Id")))
        Assert.Equal("Sharer " & FormName, rows.Rows(2)("UserName"))
    End Sub

    <Fact>
    Public Sub RestoreGivesTheStoredBytesWholeAndDeleteRemovesTheLayout()
        Dim user As Integer = NewUser("Restorer " & FormName)
        ' 10,000 random bytes (indices 0 to 9999). Seed 7 makes every run use the same data, and
        ' the size checks that the stored blob comes back whole.
        Dim bytes(9999) As Byte
        Call New Random(7).NextBytes(bytes)
        Save(user, "Big", False, False, bytes)
        Dim layouts As New Util_LayoutDAL(FormName, "Grid", user)
        ' Row 0 of GetLayouts(True) is the "[Default]" row, so row 1 is the one saved layout.
        Dim id As Integer = CInt(layouts.GetLayouts(True).Tables(0).Rows(1)("Id"))
        Dim stored As DataTable = layouts.RestoreLayoutFromDatabase(id).Tables(0)
        Assert.Equal(bytes, CType(stored.Rows(0)("LAYOUT"), Byte()))
        ' An id with no layout gives an empty table, not an error.
        Assert.Equal(0, layouts.RestoreLayoutFromDatabase(-5).Tables(0).Rows.Count)

        ' DeleteLayout finds the layout by name and user, not by id.
        layouts.DeleteLayout("Big", user)
        Assert.Equal(0, layouts.RestoreLayoutFromDatabase(id).Tables(0).Rows.Count)
    End Sub
End Class
