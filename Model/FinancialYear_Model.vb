''' <summary>
''' A financial year's values without checks: company, FromDate, ToDate, LOCKDATE, three flags and
''' FYear_Id; unset dates read Date.MinValue.
''' </summary>
Public Class FinancialYear_Model
    Public Property FromDate As Date
    Public Property LOCKDATE As Date
    Public Property Comp_Id As Integer
    Public Property ToDate As Date
    Public Property Active As Boolean
    Public Property AccountEffect As Boolean
    Public Property TCS As Boolean
    Public Property FYear_Id As Integer
End Class
