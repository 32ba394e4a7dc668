''' <summary>
''' An area's name, remark, active flag and Area_Id; no checks.
''' </summary>
Public Class M_Area_Model
    Public Property Area_Name As String
    Public Property Remark As String
    Public Property IsActive As Boolean
    Public Property Area_Id As Integer
End Class
