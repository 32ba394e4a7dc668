''' <summary>
''' A size's id, name, remark and active flag, with Length, Width and Quantity as Double.
''' </summary>
Public Class M_Size_Model
    Public Property Size_Id As Integer
    Public Property Size_Name As String
    Public Property IsActive As Boolean
    Public Property Remark As String
    Public Property Length As Double
    Public Property Width As Double
    Public Property Quantity As Double
End Class
