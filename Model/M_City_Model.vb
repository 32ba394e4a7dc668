''' <summary>
''' A city with the country and state ids it lies under, a remark, an active flag and City_Id.
''' </summary>
Public Class M_City_Model
    Public Property Country_Id As Integer
    Public Property State_Id As Integer
    Public Property City_Name As String
    Public Property Remark As String
    Public Property IsActive As Boolean
    Public Property City_Id As Integer
End Class
