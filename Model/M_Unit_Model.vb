''' <summary>
''' A unit's id, name, remark, active flag and Is_Rate flag.
''' </summary>
Public Class M_Unit_Model
    Public Property Unit_Id As Integer
    Public Property Unit_Name As String
    Public Property IsActive As Boolean
    Public Property Remark As String
    Public Property Is_Rate As Boolean
End Class
