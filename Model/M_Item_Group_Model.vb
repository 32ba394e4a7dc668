''' <summary>
''' An item group's id, name, Item_Group_Type number, active flag, remark and Barcode flag.
''' </summary>
Public Class M_Item_Group_Model
    Public Property Item_Group_Id As Integer
    Public Property Item_Group_Name As String
    Public Property Item_Group_Type As Integer
    Public Property IsActive As Boolean
    Public Property Remark As String
    Public Property Barcode As Boolean
End Class
