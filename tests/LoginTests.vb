Public Class LoginTests
    <Fact>
    Public Sub CheckLoginGivesNothingWithoutAConnectionString()
        Assert.Equal(String.Empty, SqlHelper.GetConnection())
        Assert.Null(M_User.CheckLogin("admin", "admin", 1))
    End Sub
End Class
