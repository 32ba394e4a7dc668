''' <summary>
''' A design's name, company, remark, active flag and Design_Id, unchecked.
''' </summary>
Public Class M_DesignMaster_Model
    Public Property Design_Name As String
    Public Property Company_Id As Integer
    Public Property Remark As String
    Public Property Active As Boolean
    Public Property Design_Id As Integer
End Class
