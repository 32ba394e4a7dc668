''' <summary>
''' A brand's name, company, remark, active flag and Brand_Id; no checks.
''' </summary>
Public Class M_BrandMaster_Model
    Public Property Brand_Name As String
    Public Property Company_Id As Integer
    Public Property Remark As String
    Public Property Active As Boolean
    Public Property Brand_Id As Integer
End Class
