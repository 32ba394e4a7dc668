Imports System.Data.SqlClient
Imports Model
Imports DAL


Public Class M_ColorMaster
    ''' <summary>
    ''' Each filter argument is forwarded as its own parameter, and the company is added from
    ''' CommonDAL rather than taken as an argument. The procedure therefore always receives the
    ''' company that is current in CommonDAL. GstDate is sent as a string, not a date, so the
    ''' caller's text format reaches the procedure unchanged.
    ''' </summary>
    Public Shared Function POPup_Color(ByVal SearchParam As String, ByVal QualityId As Integer, ByVal LocationId As Integer, ByVal ColorId As Integer, ByVal SizeId As Integer, ByVal D_VNO As Integer, ByVal BOOKVNO As Integer, ByVal GstDate As String) As DataTable

        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@SearchParam", SearchParam),
                                                             New SqlParameter("@CompId", CommonDAL.Get_gCompId()),
                           New SqlParameter("@QualityId", QualityId),
                           New SqlParameter("@LocationId", LocationId),
                           New SqlParameter("@ColorId", ColorId),
                           New SqlParameter("@SizeId", SizeId),
                           New SqlParameter("@D_VNO", D_VNO),
                           New SqlParameter("@BOOKVNO", BOOKVNO),
                           New SqlParameter("@GstDate", GstDate)}

        ' Only Tables(0) is kept, so further result sets from POPup_Color are discarded. The call
        ' throws if there are none.
        Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection(), CommandType.StoredProcedure, "POPup_Color", objParam).Tables(0)
        Return dt
    End Function

    Public Function Insert(objPro As M_ColorMaster_Model) As Long
        Dim objId As New SqlParameter("@RetVal", 0)
        objId.Direction = ParameterDirection.InputOutput

        ' Company_Id comes from the model here, not CommonDAL. Insert and Update therefore store
        ' the company the caller set, which can differ from the one POPup_Color sends.
        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@Color_Name", objPro.Color_Name),
                                                            New SqlParameter("@Company_Id", objPro.Company_Id),
                                                            New SqlParameter("@Remark", objPro.Remark),
                                                            New SqlParameter("@Active", objPro.Active), objId}
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection(), CommandType.StoredProcedure, "M_ColorMaster_Insert", objParam)
        ' Convert.ToInt64 yields 0 for a Nothing value but throws if the procedure leaves @RetVal
        ' as DBNull.
        Dim _RetVal As Long = Convert.ToInt64(objId.Value)

        Return _RetVal
    End Function

    Public Function Update(objPro As M_ColorMaster_Model) As Long
        Dim objId As New SqlParameter("@RetVal", 0)
        objId.Direction = ParameterDirection.InputOutput

        ' @Color_Id selects the row to change; the remaining fields mirror Insert, so Color_Id
        ' must be filled on the model first.
        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@Color_Id", objPro.Color_Id),
                                                             New SqlParameter("@Color_Name", objPro.Color_Name),
                                                             New SqlParameter("@Company_Id", objPro.Company_Id),
                                                             New SqlParameter("@Remark", objPro.Remark),
                                                             New SqlParameter("@Active", objPro.Active), objId}
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection(), CommandType.StoredProcedure, "M_ColorMaster_Update", objParam)
        Dim _RetVal As Long = Convert.ToInt64(objId.Value)

        Return _RetVal
    End Function

    Public Shared Function Delete(ByVal _Color_Id As Integer) As Integer
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput

        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@Color_Id", _Color_Id),
                                                            RetVal}

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection(), CommandType.StoredProcedure, "M_ColorMaster_Delete", objParam)

        ' The procedure's @RetVal is narrowed to Int32, so a value outside that range throws
        ' OverflowException.
        Return Convert.ToInt32(RetVal.Value)

    End Function

    ''' <summary>
    ''' Search text passes through untouched as one parameter; only the first result table is
    ''' returned.
    ''' </summary>
    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable

        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@SearchParam", SearchParam)}

        Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection(), CommandType.StoredProcedure, "M_ColorMaster_GetData", objParam).Tables(0)
        Return dt
    End Function
End Class
