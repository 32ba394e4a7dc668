Public Class CommonTests
    ' SQL of the tests themselves: each value is bound as @p0, @p1, ... unless it is a SqlParameter already.
    Private Shared Function Params(values() As Object) As SqlParameter()
        Return values.Select(Function(v, i) If(TypeOf v Is SqlParameter, CType(v, SqlParameter), New SqlParameter("@p" & i, v))).ToArray()
    End Function

    ' The first result set, Nothing where the SQL gives none.
    Friend Shared Function Query(sql As String, ParamArray values() As Object) As DataTable
        Return SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.Text, sql, Params(values)).Tables.Cast(Of DataTable).FirstOrDefault()
    End Function

    Friend Shared Sub Execute(sql As String, ParamArray values() As Object)
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.Text, sql, Params(values))
    End Sub

    ' Runs an INSERT and gives the id it made.
    Friend Shared Function NewId(sql As String, ParamArray values() As Object) As Integer
        Return CInt(Query(sql & "; SELECT LAST_INSERT_ID()", values).Rows(0)(0))
    End Function

    <Fact>
    Public Sub GetServerDateGivesTheServersTime()
        Assert.InRange(Common.GetServerDate(), Date.Now.AddMinutes(-1), Date.Now.AddMinutes(1))
    End Sub

    <Fact>
    Public Sub WriteErrorLogStoresTheRow()
        Dim message As String = "Test failure " & Guid.NewGuid().ToString()
        Common.WriteError_Log(message, 2, 3, "frmTest", "Save", 4, 5, 6, "conn", "Error", "remark")
        Dim rows As DataTable = Query("SELECT Form_Name, FY_Id, User_Id, Remark FROM ErrorLog WHERE ErrorLog=@m", New SqlParameter("@m", message))
        Assert.Equal(1, rows.Rows.Count)
        Assert.Equal("frmTest", rows.Rows(0)("Form_Name"))
        Assert.Equal(5, CInt(rows.Rows(0)("FY_Id")))
        Assert.Equal("remark", rows.Rows(0)("Remark"))
    End Sub
End Class
