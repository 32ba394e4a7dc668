''' <summary>
''' Checks that M_User.CheckLogin returns Nothing when no connection string can be read. It runs the
''' call in a separate AppDomain whose configuration file is none.config, so SqlHelper.GetConnection
''' gives an empty string there, and the domain is always unloaded afterwards.
''' </summary>
Public Class LoginTests
    <Fact>
    Public Sub CheckLoginGivesNothingWithoutAConnectionString()
        Assert.NotEqual(String.Empty, SqlHelper.GetConnection())
        Dim setup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = "none.config"}
        Dim domain As AppDomain = AppDomain.CreateDomain("NoConfig", Nothing, setup)
        Try
            domain.DoCallBack(AddressOf CheckLoginWithoutConnection)
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    Private Shared Sub CheckLoginWithoutConnection()
        Assert.Equal(String.Empty, SqlHelper.GetConnection())
        Assert.Null(M_User.CheckLogin("admin", "admin", 1))
    End Sub
End Class
