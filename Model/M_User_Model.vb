''' <summary>
''' A user: id, name, Password string, active flag, Comp_Id and Level_Id.
''' </summary>
Public Class M_User_Model
    Public Property User_Id As Integer
    Public Property User_Name As String
    Public Property IsActive As Boolean
    Public Property Password As String
    Public Property Comp_Id As Integer
    Public Property Level_Id As Integer
End Class
