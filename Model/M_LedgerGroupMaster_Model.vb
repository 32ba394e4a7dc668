''' <summary>
''' A ledger group's name, company, remark, active flag and LedgerGroup_Id, unchecked.
''' </summary>
Public Class M_LedgerGroupMaster_Model
    Public Property LedgerGroup_Name As String
    Public Property Company_Id As Integer
    Public Property Remark As String
    Public Property Active As Boolean
    Public Property LedgerGroup_Id As Integer
End Class
