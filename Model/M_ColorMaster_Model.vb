''' <summary>
''' A colour's name, company, remark, active flag and Color_Id, unchecked.
''' </summary>
Public Class M_ColorMaster_Model
    Public Property Color_Name As String
    Public Property Company_Id As Integer
    Public Property Remark As String
    Public Property Active As Boolean
    Public Property Color_Id As Integer
End Class
