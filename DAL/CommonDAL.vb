''' <summary>
''' The session that the calling program sets after login: company, financial year and user.
''' </summary>
Public Class CommonDAL
    Public Shared gCompId As Integer
    Public Shared gYearId As Integer
    Public Shared gLogId As Integer

    Public Shared Function Get_gCompId() As Integer
        Return gCompId
    End Function

    Public Shared Function Get_gYearId() As Integer
        Return gYearId
    End Function

    Public Shared Function Get_gLogId() As Integer
        Return gLogId
    End Function
End Class
