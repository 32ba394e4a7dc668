Imports System.Data.SqlClient
Imports Model
Imports DAL
Public Class FinancialYear_Master
    Public Function Insert(objPro As FinancialYear_Model) As Long
        ' @RetVal is InputOutput rather than Output, so its starting value 0 is also sent to the
        ' procedure. After the call, Value holds whatever the procedure wrote back, and that
        ' becomes the returned Long.
        Dim objId As New SqlParameter("@RetVal", 0)
        objId.Direction = ParameterDirection.InputOutput

        ' Comp_Id is taken from the model here, not from CommonDAL as in the other classes, so the
        ' caller must set it. Stored procedure parameters bind by name, so the array order does
        ' not matter, but every name must match the procedure.
        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@FromDate", objPro.FromDate),
                                                             New SqlParameter("@LOCKDATE", objPro.LOCKDATE),
                                                             New SqlParameter("@Comp_Id", objPro.Comp_Id),
                                                             New SqlParameter("@ToDate", objPro.ToDate),
                                                             New SqlParameter("@Active", objPro.Active),
                                                             New SqlParameter("@AccountEffect", objPro.AccountEffect),
                                                             New SqlParameter("@TCS", objPro.TCS),
                                                             objId}
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "FinancialYear_Insert", objParam)
        ' Convert.ToInt64 gives 0 if Value is Nothing, but throws InvalidCastException if the
        ' procedure leaves it as DBNull.
        Dim _RetVal As Long = Convert.ToInt64(objId.Value)

        Return _RetVal
    End Function

    Public Function Update(objPro As FinancialYear_Model) As Long
        Dim objId As New SqlParameter("@RetVal", 0)
        objId.Direction = ParameterDirection.InputOutput

        ' Same fields as Insert plus @FYear_Id, which selects the row to change, so FYear_Id must
        ' be set on the model before calling.
        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@FYear_Id", objPro.FYear_Id),
                                                             New SqlParameter("@FromDate", objPro.FromDate),
                                                             New SqlParameter("@LOCKDATE", objPro.LOCKDATE),
                                                             New SqlParameter("@Comp_Id", objPro.Comp_Id),
                                                             New SqlParameter("@ToDate", objPro.ToDate),
                                                             New SqlParameter("@Active", objPro.Active),
                                                             New SqlParameter("@AccountEffect", objPro.AccountEffect),
                                                             New SqlParameter("@TCS", objPro.TCS),
                                                             objId}
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "FinancialYear_Update", objParam)
        Dim _RetVal As Long = Convert.ToInt64(objId.Value)
        Return _RetVal
    End Function

    Public Shared Function Delete(ByVal _FYear_Id As Integer) As Integer
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput

        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@FYear_Id", _FYear_Id),
                                                            RetVal}

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "FinancialYear_Delete", objParam)

        ' Convert.ToInt32 throws OverflowException if the procedure writes back a value outside
        ' the Int32 range.
        Return Convert.ToInt32(RetVal.Value)

    End Function

    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable

        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@SearchParam", SearchParam)}

        ' Only Tables(0) is returned, so any later result sets are dropped. The call throws if the
        ' procedure produces no result set at all.
        Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "FinancialYear_GetData", objParam).Tables(0)
        Return dt
    End Function

    Public Function CheckYear() As Long
        Dim objId As New SqlParameter("@RetVal", 0)
        objId.Direction = ParameterDirection.InputOutput

        Dim objParam As SqlParameter() = New SqlParameter() {objId}
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "CheckYear", objParam)
        Dim _RetVal As Long = Convert.ToInt64(objId.Value)

        Return _RetVal
    End Function
End Class
