''' <summary>
''' A country's name, remark, active flag and Country_Id, unchecked.
''' </summary>
Public Class M_Country_Model
    Public Property Country_Name As String
    Public Property Remark As String
    Public Property IsActive As Boolean
    Public Property Country_Id As Integer
End Class
