''' <summary>
''' A machine's name, remark, Khata_Id, active flag and Machine_Id, unchecked.
''' </summary>
Public Class M_Machine_Model
    Public Property Machine_Name As String
    Public Property Remark As String
    Public Property Khata_Id As Integer
    Public Property IsActive As Boolean
    Public Property Machine_Id As Integer
End Class
