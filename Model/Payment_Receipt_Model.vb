''' <summary>
''' One payment or receipt voucher with no logic: PayRecType text, EDATE, BOOKVNO and V_NO, cash or
''' bank and account codes, AMOUNT, TDS, SGST, CGST and IGST each beside a P-suffixed twin, the RCM
''' flag, cheque and bank, three remarks, detail rows in a DataTable and V_id.
''' </summary>
Public Class Payment_Receipt_Model
    Public Property PayRecType As String
    Public Property EDATE As Date
    Public Property BOOKVNO As Integer
    Public Property CashBankCode As Integer
    Public Property ACCODE As Integer
    Public Property AMOUNT As Double
    Public Property TDSP As Double
    Public Property TDS As Double
    Public Property SGSTP As Double
    Public Property SGST As Double
    Public Property CGSTP As Double
    Public Property CGST As Double
    Public Property IGSTP As Double
    Public Property IGST As Double
    Public Property RCM As Boolean
    Public Property ChequeNo As String
    Public Property BankName As String
    Public Property Remark1 As String
    Public Property Remark2 As String
    Public Property Remark3 As String
    Public Property V_NO As Integer
    Public Property _Dt_Detail As DataTable
    Public Property V_id As Integer
End Class
