''' <summary>
''' A batch's id, name, remark, active flag, MfgDate and ExpDate; unset dates read Date.MinValue.
''' </summary>
Public Class M_Batch_Model
    Public Property Batch_Id As Integer
    Public Property Batch_Name As String
    Public Property IsActive As Boolean
    Public Property Remark As String
    Public Property MfgDate As Date
    Public Property ExpDate As Date
End Class
