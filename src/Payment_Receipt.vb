Imports System.Data.SqlClient
Imports Model
Imports DAL

Public Class Payment_Receipt
    Public Function Insert(objPro As Payment_Receipt_Model) As Long
        Dim objId As New SqlParameter("@RetVal", 0)
        objId.Direction = ParameterDirection.InputOutput

        ' Each tax value and its P-suffixed partner (TDS and TDSP, SGST and SGSTP, and so on) are
        ' sent as separate parameters. Nothing here derives one from the other, so any relation
        ' between them must be kept by the caller or the procedure. @TRANVNO takes the model's
        ' V_NO, while the row id V_id is not sent on insert.
        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@PayRecType", objPro.PayRecType),
                                                            New SqlParameter("@EDATE", objPro.EDATE),
                                                            New SqlParameter("@BOOKVNO", objPro.BOOKVNO),
                                                            New SqlParameter("@CashBankCode", objPro.CashBankCode),
                                                            New SqlParameter("@ACCODE", objPro.ACCODE),
                                                            New SqlParameter("@AMOUNT", objPro.AMOUNT),
                                                            New SqlParameter("@TDSP", objPro.TDSP),
                                                            New SqlParameter("@TDS", objPro.TDS),
                                                            New SqlParameter("@SGSTP", objPro.SGSTP),
                                                            New SqlParameter("@SGST", objPro.SGST),
                                                            New SqlParameter("@CGSTP", objPro.CGSTP),
                                                            New SqlParameter("@CGST", objPro.CGST),
                                                            New SqlParameter("@IGSTP", objPro.IGSTP),
                                                            New SqlParameter("@IGST", objPro.IGST),
                                                            New SqlParameter("@RCM", objPro.RCM),
                                                            New SqlParameter("@ChequeNo", objPro.ChequeNo),
                                                            New SqlParameter("@BankName", objPro.BankName),
                                                            New SqlParameter("@Remark1", objPro.Remark1),
                                                            New SqlParameter("@Remark2", objPro.Remark2),
                                                            New SqlParameter("@Remark3", objPro.Remark3),
                                                            New SqlParameter("@TRANVNO", objPro.V_NO),
                                                            New SqlParameter("@COMPCODE", CommonDAL.Get_gCompId()),
                                                            New SqlParameter("@YEARID", CommonDAL.Get_gYearId()),
                                                            New SqlParameter("@Dt_Detail", objPro._Dt_Detail),
                                                            New SqlParameter("@CBY", CommonDAL.Get_gLogId()),
                                                            objId}
        ' Runs M_Ledger_Insert rather than a procedure named after this class. The header fields
        ' and the model's _Dt_Detail go in the same command, so both reach the database in one
        ' call.
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection(), CommandType.StoredProcedure, "M_Ledger_Insert", objParam)
        Dim _RetVal As Long = Convert.ToInt64(objId.Value)

        Return _RetVal
    End Function

    Public Function Update(objPro As Payment_Receipt_Model) As Long
        Dim objId As New SqlParameter("@RetVal", 0)
        objId.Direction = ParameterDirection.InputOutput

        ' The model's V_id goes to @VNO to select the voucher, while V_NO still goes to @TRANVNO.
        ' Id and number are separate values, and both must be set before Update. @MBY replaces
        ' @CBY so the current login is sent as the modifier.
        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@VNO", objPro.V_id),
                                                            New SqlParameter("@PayRecType", objPro.PayRecType),
                                                            New SqlParameter("@EDATE", objPro.EDATE),
                                                            New SqlParameter("@BOOKVNO", objPro.BOOKVNO),
                                                            New SqlParameter("@CashBankCode", objPro.CashBankCode),
                                                            New SqlParameter("@ACCODE", objPro.ACCODE),
                                                            New SqlParameter("@AMOUNT", objPro.AMOUNT),
                                                            New SqlParameter("@TDSP", objPro.TDSP),
                                                            New SqlParameter("@TDS", objPro.TDS),
                                                            New SqlParameter("@SGSTP", objPro.SGSTP),
                                                            New SqlParameter("@SGST", objPro.SGST),
                                                            New SqlParameter("@CGSTP", objPro.CGSTP),
                                                            New SqlParameter("@CGST", objPro.CGST),
                                                            New SqlParameter("@IGSTP", objPro.IGSTP),
                                                            New SqlParameter("@IGST", objPro.IGST),
                                                            New SqlParameter("@RCM", objPro.RCM),
                                                            New SqlParameter("@ChequeNo", objPro.ChequeNo),
                                                            New SqlParameter("@BankName", objPro.BankName),
                                                            New SqlParameter("@Remark1", objPro.Remark1),
                                                            New SqlParameter("@Remark2", objPro.Remark2),
                                                            New SqlParameter("@Remark3", objPro.Remark3),
                                                            New SqlParameter("@TRANVNO", objPro.V_NO),
                                                            New SqlParameter("@COMPCODE", CommonDAL.Get_gCompId()),
                                                            New SqlParameter("@YEARID", CommonDAL.Get_gYearId()),
                                                            New SqlParameter("@Dt_Detail", objPro._Dt_Detail),
                                                            New SqlParameter("@MBY", CommonDAL.Get_gLogId()),
                                                            objId}

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection(), CommandType.StoredProcedure, "M_Ledger_Update", objParam)
        Dim _RetVal As Long = Convert.ToInt64(objId.Value)
        Return _RetVal
    End Function

    Public Shared Function Delete(ByVal _VNO As Integer) As Integer
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput

        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@VNO", _VNO),
                                                            RetVal}

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection(), CommandType.StoredProcedure, "M_Ledger_Delete", objParam)

        Return Convert.ToInt32(RetVal.Value)

    End Function

    Public Shared Function UNDOBOOKCLOSE() As Integer
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput

        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@YEARID", CommonDAL.Get_gYearId()),
                                                            RetVal}

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection(), CommandType.StoredProcedure, "UNDO_BOOK_CLOSE", objParam)

        Return Convert.ToInt32(RetVal.Value)

    End Function


    ''' <summary>
    ''' Same parameter layout as Delete, but it runs M_Ledger_From_Transaction_Delete. Which rows
    ''' each procedure removes is decided in the database, not here.
    ''' </summary>
    Public Shared Function M_Ledger_From_Transaction_Delete(ByVal _VNO As Integer) As Integer
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput

        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@VNO", _VNO),
                                                            RetVal}

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection(), CommandType.StoredProcedure, "M_Ledger_From_Transaction_Delete", objParam)

        Return Convert.ToInt32(RetVal.Value)

    End Function

    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable

        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@SearchParam", SearchParam)}

        ' Only the first result table of M_Ledger_GetData is returned, and the call throws if the
        ' procedure yields none.
        Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection(), CommandType.StoredProcedure, "M_Ledger_GetData", objParam).Tables(0)
        Return dt
    End Function

    ''' <summary>
    ''' Returns the whole DataSet rather than Tables(0), so callers can read every result set the
    ''' print procedure produces, in the order it produces them.
    ''' </summary>
    Public Shared Function GetVoucherPrint(ByVal SearchParam As String) As DataSet

        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@SearchParam", SearchParam)}

        Dim ds As DataSet = SqlHelper.ExecuteDataset(SqlHelper.GetConnection(), CommandType.StoredProcedure, "GetVoucherPrint", objParam)
        Return ds
    End Function

    Public Shared Function GetRecentEntry(ByVal SearchParam As String) As DataTable

        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@SearchParam", SearchParam)}

        ' Search text is passed as given, and only the first result table of M_Ledger_RecentEntry
        ' is returned.
        Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection(), CommandType.StoredProcedure, "M_Ledger_RecentEntry", objParam).Tables(0)
        Return dt
    End Function
    ''' <summary>
    ''' Like GetVoucherPrint, keeps all result sets from Payment_Receipt_Master instead of only the
    ''' first.
    ''' </summary>
    Public Shared Function GetData_Master(ByVal SearchParam As String) As DataSet

        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@SearchParam", SearchParam)}

        Dim ds As DataSet = SqlHelper.ExecuteDataset(SqlHelper.GetConnection(), CommandType.StoredProcedure, "Payment_Receipt_Master", objParam)
        Return ds
    End Function

    ''' <summary>
    ''' Same filter rule as the beam version. A non-empty filter such as "BOOKVNO=2" with year id 4
    ''' becomes "BOOKVNO=2 AND M_Ledger.YEARID=4". An empty or Nothing filter is sent unchanged,
    ''' with no year condition. A Nothing scalar becomes 0 through CInt, while DBNull throws.
    ''' </summary>
    Public Shared Function GetVoucherNo(ByVal SearchParam As String) As Integer
        If SearchParam = "" Then
        Else
            SearchParam = SearchParam & " AND M_Ledger.YEARID=" & CommonDAL.Get_gYearId()
        End If
        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@SearchParam", SearchParam)}

        Return CInt(SqlHelper.ExecuteScalar(SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_M_Ledger_VoucherNo", objParam))
    End Function
    ''' <summary>
    ''' The Catch only rethrows with Throw, which keeps the original stack trace, so a failure
    ''' surfaces exactly as it would without the Try.
    ''' </summary>
    Public Shared Function GetChequeNo(ByVal SearchParam As String) As DataTable
        Try
            Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@SearchParam", SearchParam)}
            Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection(), CommandType.StoredProcedure, "GetChequeNo", objParam).Tables(0)
            Return dt
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Unlike most methods here, the company arrives as the CompId argument instead of from
    ''' CommonDAL, so the caller chooses which company is sent. PR and PRDATE are passed as strings,
    ''' with no conversion in this method.
    ''' </summary>
    Public Shared Function Get_Pending_Bill(ByVal V_Id As Integer, ByVal ACCODE As Integer, ByVal CompId As Integer, ByVal PR As String, ByVal PRDATE As String) As DataTable
        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@V_Id", V_Id),
                                                             New SqlParameter("@ACCODE", ACCODE), New SqlParameter("@CompId", CompId), New SqlParameter("@PR", PR), New SqlParameter("@PRDATE", PRDATE)}

        Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_Pending_Bill", objParam).Tables(0)
        Return dt
    End Function


End Class
