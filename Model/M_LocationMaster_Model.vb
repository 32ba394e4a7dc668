''' <summary>
''' A location's name, LGST_TIN_NO, LAddress1 and LPin_No as text, LCity_Id, LState_Id and
''' LCountry_Id, company, remark and active flag, with Location_Id.
''' </summary>
Public Class M_LocationMaster_Model
    Public Property Location_Name As String
    Public Property LGST_TIN_NO As String
    Public Property LAddress1 As String
    Public Property LPin_No As String
    Public Property LCity_Id As Integer
    Public Property LState_Id As Integer
    Public Property LCountry_Id As Integer
    Public Property Company_Id As Integer
    Public Property Remark As String
    Public Property IsActive As Boolean
    Public Property Location_Id As Integer
End Class
