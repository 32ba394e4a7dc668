' Wraps the location stored procedures: a popup search, insert, update, delete and a plain search
' listing. Each method fills a fixed-size SqlParameter array and hands it, with a connection from
' SqlHelper.GetConnection, to SqlHelper. It then either returns the first result table or reads
' back the @RetVal parameter. No state is kept between calls.
Imports System.Data.SqlClient
Imports DAL
Imports Model
Public Class M_LocationMaster

    ''' <summary>
    ''' VB array bounds are inclusive, so arrPara(8) holds nine parameters, indexes 0 to 8, and each
    ''' one is filled below.
    ''' </summary>
    Public Shared Function POPup_Location(ByVal SearchParam As String, ByVal QualityId As Integer, ByVal LocationId As Integer, ByVal ColorId As Integer, ByVal SizeId As Integer, ByVal D_VNO As Integer, ByVal BOOKVNO As Integer, ByVal GstDate As String) As DataTable
        Dim arrPara(8) As SqlParameter
        arrPara(0) = New SqlParameter("@SearchParam", SearchParam)
        ' The company id is not an argument here; it is read from CommonDAL on every call.
        arrPara(1) = New SqlParameter("@CompId", CommonDAL.Get_gCompId)
        arrPara(2) = New SqlParameter("@QualityId", QualityId)
        arrPara(3) = New SqlParameter("@LocationId", LocationId)
        arrPara(4) = New SqlParameter("@ColorId", ColorId)
        arrPara(5) = New SqlParameter("@SizeId", SizeId)
        arrPara(6) = New SqlParameter("@D_VNO", D_VNO)
        arrPara(7) = New SqlParameter("@BOOKVNO", BOOKVNO)
        arrPara(8) = New SqlParameter("@GstDate", GstDate)
        Dim dt As DataTable
        ' Only the first result set of the procedure is returned, and any later tables are
        ' dropped.
        dt = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "POPup_Location", arrPara).Tables(0)
        Return dt
    End Function
    ''' <summary>
    ''' Unlike the other methods, this one is an instance method, so callers need an
    ''' M_LocationMaster object to use it.
    ''' </summary>
    Public Function Insert(ByVal objPro As Model.M_LocationMaster_Model) As Int64
        Dim arrPara(10) As SqlParameter

        arrPara(0) = New SqlParameter("@Location_Name", objPro.Location_Name)
        arrPara(1) = New SqlParameter("@LGST_TIN_NO", objPro.LGST_TIN_NO)
        arrPara(2) = New SqlParameter("@LAddress1", objPro.LAddress1)
        arrPara(3) = New SqlParameter("@LPin_No", objPro.LPin_No)
        arrPara(4) = New SqlParameter("@LCity_Id", objPro.LCity_Id)
        arrPara(5) = New SqlParameter("@LState_Id", objPro.LState_Id)
        arrPara(6) = New SqlParameter("@LCountry_Id", objPro.LCountry_Id)
        arrPara(7) = New SqlParameter("@Company_Id", objPro.Company_Id)
        arrPara(8) = New SqlParameter("@Remark", objPro.Remark)
        arrPara(9) = New SqlParameter("@IsActive", objPro.IsActive)

        ' @RetVal must stay in the last slot, because the result is read back by index 10. It is
        ' InputOutput and starts at 0, so 0 comes back if the procedure does not assign it.
        arrPara(10) = New SqlParameter("@RetVal", 0)
        arrPara(10).Direction = ParameterDirection.InputOutput
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_LocationMaster_Insert", arrPara)
        Dim retval As Int64 = Convert.ToInt64(arrPara(10).Value)
        Return retval
    End Function
    Public Function Update(ByVal objPro As Model.M_LocationMaster_Model) As Int64
        ' Location_Id takes slot 0 here, which shifts every later field up by one. @RetVal
        ' therefore sits at index 11, not 10 as in Insert.
        Dim arrPara(11) As SqlParameter

        arrPara(0) = New SqlParameter("@Location_Id", objPro.Location_Id)
        arrPara(1) = New SqlParameter("@Location_Name", objPro.Location_Name)
        arrPara(2) = New SqlParameter("@LGST_TIN_NO", objPro.LGST_TIN_NO)
        arrPara(3) = New SqlParameter("@LAddress1", objPro.LAddress1)
        arrPara(4) = New SqlParameter("@LPin_No", objPro.LPin_No)
        arrPara(5) = New SqlParameter("@LCity_Id", objPro.LCity_Id)
        arrPara(6) = New SqlParameter("@LState_Id", objPro.LState_Id)
        arrPara(7) = New SqlParameter("@LCountry_Id", objPro.LCountry_Id)
        arrPara(8) = New SqlParameter("@Company_Id", objPro.Company_Id)
        arrPara(9) = New SqlParameter("@Remark", objPro.Remark)
        arrPara(10) = New SqlParameter("@IsActive", objPro.IsActive)

        arrPara(11) = New SqlParameter("@RetVal", 0)
        arrPara(11).Direction = ParameterDirection.InputOutput
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_LocationMaster_Update", arrPara)
        Dim retval As Int64 = Convert.ToInt64(arrPara(11).Value)
        Return retval
    End Function
    Public Shared Function Delete(ByVal _Location_Id As Integer) As Integer
        Dim arrPara(1) As SqlParameter
        arrPara(0) = New SqlParameter("@Location_Id", _Location_Id)
        arrPara(1) = New SqlParameter("@RetVal", 0)
        arrPara(1).Direction = ParameterDirection.InputOutput
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_LocationMaster_Delete", arrPara)
        Return Convert.ToInt32(arrPara(1).Value)
    End Function
    ''' <summary>
    ''' Only the search text is passed, and no company id, unlike POPup_Location.
    ''' </summary>
    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim arrPara(0) As SqlParameter
        arrPara(0) = New SqlParameter("@SearchParam", SearchParam)
        Dim dt As DataTable
        dt = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_LocationMaster_GetData", arrPara).Tables(0)
        Return dt
    End Function

End Class
