Public Class CommonTests
    Friend Shared Function Query(sql As String, ParamArray params() As SqlParameter) As DataTable
        Return SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.Text, sql, params).Tables(0)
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
