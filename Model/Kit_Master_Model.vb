''' <summary>
''' A kit's name and Kit_id, with its detail rows in a DataTable.
''' </summary>
Public Class Kit_Master_Model
    Public Property Kit_Name As String
    Public Property _Dt_Detail As DataTable
    Public Property Kit_id As Integer
End Class
