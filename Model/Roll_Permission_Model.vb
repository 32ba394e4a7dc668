''' <summary>
''' One user's rights on one form: view, add, edit and delete flags, all False when unset.
''' </summary>
Public Class Roll_Permission_Model
    Public Property UserID As Integer
    Public Property FormID As Integer
    Public Property Can_View As Boolean
    Public Property Can_Add As Boolean
    Public Property Can_Edit As Boolean
    Public Property Can_Delete As Boolean
End Class
