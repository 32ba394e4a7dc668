Imports System.Data.SqlClient
Imports Model
Imports DAL

''' <summary>
''' Data access for beam records. Insert and Update send every model field together with the
''' company, year and user held by CommonDAL. Delete and GetDataTable work by id or search text.
''' GetVoucherNo asks the database for a beam number limited to the current year.
''' </summary>
Public Class M_BeamMaster
    Public Function Insert(objPro As M_BeamMaster_Model) As Long
        Dim objId As New SqlParameter("@RetVal", 0)
        objId.Direction = ParameterDirection.InputOutput

        ' @COMPCODE, @YEARID and @CBY are not on the model. They are read from CommonDAL at call
        ' time, so each inserted record carries whatever company, year and login CommonDAL holds
        ' when Insert runs.
        Dim objParam As SqlParameter() = New SqlParameter() {
                                            New SqlParameter("@Type", objPro.Type),
                                            New SqlParameter("@EDATE", objPro.EDATE),
                                            New SqlParameter("@B_NO", objPro.B_NO),
                                            New SqlParameter("@ProdKhata_Id", objPro.ProdKhata_Id),
                                            New SqlParameter("@Quality_Id", objPro.Quality_Id),
                                            New SqlParameter("@Design_Id", objPro.Design_Id),
                                            New SqlParameter("@Meter", objPro.Meter),
                                            New SqlParameter("@Taka", objPro.Taka),
                                            New SqlParameter("@Shortage", objPro.Shortage),
                                            New SqlParameter("@Warper_Id", objPro.Warper_Id),
                                            New SqlParameter("@Wrate", objPro.Wrate),
                                            New SqlParameter("@Pasariwala_Id", objPro.Pasariwala_Id),
                                            New SqlParameter("@Prate", objPro.Prate),
                                            New SqlParameter("@Machine_Id", objPro.Machine_Id),
                                            New SqlParameter("@LoadKhata_Id", objPro.LoadKhata_Id),
                                            New SqlParameter("@LoadDate", objPro.LoadDate),
                                            New SqlParameter("@COMPCODE", CommonDAL.Get_gCompId()),
                                            New SqlParameter("@YEARID", CommonDAL.Get_gYearId()),
                                            New SqlParameter("@CBY", CommonDAL.Get_gLogId()),
                                            objId}
        ' The returned Long is the value the procedure placed in @RetVal. The caller decides what
        ' a given value means.
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection(), CommandType.StoredProcedure, "M_BeamMaster_Insert", objParam)
        Dim _RetVal As Long = Convert.ToInt64(objId.Value)

        Return _RetVal
    End Function

    Public Function Update(objPro As M_BeamMaster_Model) As Long
        Dim objId As New SqlParameter("@RetVal", 0)
        objId.Direction = ParameterDirection.InputOutput

        ' Differs from Insert only by @B_id, which selects the row, and by @MBY in place of @CBY,
        ' so the current login is sent as the modifier rather than the creator.
        Dim objParam As SqlParameter() = New SqlParameter() {
                                            New SqlParameter("@B_id", objPro.B_id),
                                            New SqlParameter("@Type", objPro.Type),
                                            New SqlParameter("@EDATE", objPro.EDATE),
                                             New SqlParameter("@B_NO", objPro.B_NO),
                                            New SqlParameter("@ProdKhata_Id", objPro.ProdKhata_Id),
                                            New SqlParameter("@Quality_Id", objPro.Quality_Id),
                                            New SqlParameter("@Design_Id", objPro.Design_Id),
                                            New SqlParameter("@Meter", objPro.Meter),
                                            New SqlParameter("@Taka", objPro.Taka),
                                            New SqlParameter("@Shortage", objPro.Shortage),
                                            New SqlParameter("@Warper_Id", objPro.Warper_Id),
                                            New SqlParameter("@Wrate", objPro.Wrate),
                                            New SqlParameter("@Pasariwala_Id", objPro.Pasariwala_Id),
                                            New SqlParameter("@Prate", objPro.Prate),
                                            New SqlParameter("@Machine_Id", objPro.Machine_Id),
                                            New SqlParameter("@LoadKhata_Id", objPro.LoadKhata_Id),
                                            New SqlParameter("@LoadDate", objPro.LoadDate),
                                            New SqlParameter("@COMPCODE", CommonDAL.Get_gCompId()),
                                            New SqlParameter("@YEARID", CommonDAL.Get_gYearId()),
                                            New SqlParameter("@MBY", CommonDAL.Get_gLogId()),
                                            objId}
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection(), CommandType.StoredProcedure, "M_BeamMaster_Update", objParam)
        Dim _RetVal As Long = Convert.ToInt64(objId.Value)
        Return _RetVal
    End Function

    Public Shared Function Delete(ByVal _BId As Integer) As Integer
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput

        ' The parameter here is @BId, without the underscore used by @B_id in Update. The name
        ' must match the M_BeamMaster_Delete procedure exactly, or the call fails.
        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@BId", _BId),
                                                            RetVal}

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection(), CommandType.StoredProcedure, "M_BeamMaster_Delete", objParam)

        Return Convert.ToInt32(RetVal.Value)

    End Function
    ''' <summary>
    ''' The search text is forwarded unchanged as one parameter, and only the first result table
    ''' comes back. Unlike GetVoucherNo, no year condition is added here.
    ''' </summary>
    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable

        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@SearchParam", SearchParam)}

        Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection(), CommandType.StoredProcedure, "M_BeamMaster_GetData", objParam).Tables(0)
        Return dt
    End Function

    ''' <summary>
    ''' Builds a filter string and returns the scalar from Get_M_BeamMaster_BeamNo as an Integer. A
    ''' non-empty filter gets the current year appended. For example, "B_NO&gt;0" with year id 5
    ''' becomes "B_NO&gt;0 AND M_BeamMaster.YEARID=5". An empty filter is sent unchanged, with no
    ''' year condition. In VB, Nothing compares equal to "", so a Nothing argument also takes the
    ''' empty branch.
    ''' </summary>
    Public Shared Function GetVoucherNo(ByVal SearchParam As String) As Integer
        If SearchParam = "" Then
        Else
            ' The appended text starts with a space and AND, so the caller's text must be a
            ' complete condition that still reads correctly when another condition follows it.
            SearchParam = SearchParam & " AND M_BeamMaster.YEARID=" & CommonDAL.Get_gYearId()
        End If
        Dim objParam As SqlParameter() = New SqlParameter() {New SqlParameter("@SearchParam", SearchParam)}

        ' If the scalar comes back as Nothing, CInt gives 0. A DBNull result throws
        ' InvalidCastException, and a value too large for Integer throws OverflowException.
        Return CInt(SqlHelper.ExecuteScalar(SqlHelper.GetConnection(), CommandType.StoredProcedure, "Get_M_BeamMaster_BeamNo", objParam))
    End Function
End Class
