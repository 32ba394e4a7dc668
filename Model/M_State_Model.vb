''' <summary>
''' A state under Country_Id, with its name, State_Code as text, remark, Is_Active and State_Id.
''' </summary>
Public Class M_State_Model
    Public Property Country_Id As Integer
    Public Property State_Name As String
    Public Property Remark As String
    Public Property State_Code As String
    Public Property Is_Active As Boolean
    Public Property State_Id As Integer
End Class
