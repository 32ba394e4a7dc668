Imports Model
Imports DAL
Imports System.Data.SqlClient

Public Class M_BeamUnloadMaster

#Region "Save Operation"
    Public Function Insert(ByVal objPro As Model.M_BeamUnloadMaster_Model) As Int64

        Dim objparam(8) As SqlParameter
        objparam(0) = New SqlParameter("@unloaddate", objPro.unloaddate)
        objparam(1) = New SqlParameter("@B_NO", objPro.B_NO)
        objparam(2) = New SqlParameter("@Machine_Id", objPro.Machine_Id)
        objparam(3) = New SqlParameter("@LoadKhata_Id", objPro.LoadKhata_Id)
        objparam(4) = New SqlParameter("@LoadDate", objPro.LoadDate)

        objparam(5) = New SqlParameter("@COMPCODE", CommonDAL.Get_gCompId)
        objparam(6) = New SqlParameter("@YEARID", CommonDAL.Get_gYearId)
        objparam(7) = New SqlParameter("@CBY", CommonDAL.Get_gLogId)
        '-- comman parameters
        objparam(8) = New SqlParameter("@RetVal", 0)
        objparam(8).Direction = ParameterDirection.InputOutput

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_BeamUnloadMaster_Insert", objparam)
        Dim ReturnValue = Convert.ToInt64(objparam(8).Value)
        Return ReturnValue
    End Function
#End Region

#Region "Update Operation"
    Public Function Update(ByVal objPro As Model.M_BeamUnloadMaster_Model) As Int64

        Dim objparam(9) As SqlParameter
        objparam(0) = New SqlParameter("@B_U_id", objPro.B_U_id)
        objparam(1) = New SqlParameter("@unloaddate", objPro.unloaddate)
        objparam(2) = New SqlParameter("@B_NO", objPro.B_NO)
        objparam(3) = New SqlParameter("@Machine_Id", objPro.Machine_Id)
        objparam(4) = New SqlParameter("@LoadKhata_Id", objPro.LoadKhata_Id)
        objparam(5) = New SqlParameter("@LoadDate", objPro.LoadDate)
        objparam(6) = New SqlParameter("@COMPCODE", CommonDAL.Get_gCompId)
        objparam(7) = New SqlParameter("@YEARID", CommonDAL.Get_gYearId)
        objparam(8) = New SqlParameter("@MBY", CommonDAL.Get_gLogId)
        '-- comman parameters
        objparam(9) = New SqlParameter("@RetVal", 0)
        objparam(9).Direction = ParameterDirection.InputOutput

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_BeamUnloadMaster_Update", objparam)
        Dim ReturnValue = Convert.ToInt64(objparam(9).Value)
        Return ReturnValue
    End Function
#End Region


#Region "Delete Operation"
    Public Shared Function Delete(ByVal _BId As Integer) As Integer
        Dim objparam(1) As SqlParameter
        objparam(0) = New SqlParameter("@B_U_id", _BId)
        '-- comman parameters
        objparam(1) = New SqlParameter("@RetVal", 0)
        objparam(1).Direction = ParameterDirection.InputOutput

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_BeamUnloadMaster_Delete", objparam)
        Return Convert.ToInt32(objparam(1).Value)
    End Function
#End Region


#Region "Get Operation"
    ''' <summary>
    ''' Unlike the Insert and Update calls, only the search text is sent here. No company or year id
    ''' is added, so any scoping rests on SearchParam and the procedure.
    ''' </summary>
    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim dt As DataTable
        Dim objparam(0) As SqlParameter
        objparam(0) = New SqlParameter("@SearchParam", SearchParam)
        dt = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_BeamUnloadMaster_GetData", objparam).Tables(0)
        Return dt
    End Function
#End Region
#Region "Get Operation"
    ''' <summary>
    ''' Returns a single value from Get_M_BeamUnloadMaster_BeamNo through ExecuteScalar. CInt turns
    ''' a Nothing result, from no rows, into 0.
    ''' </summary>
    Public Shared Function GetVoucherNo(ByVal SearchParam As String) As Integer
        Dim ReturnValue As Integer
        ' A non-empty filter is narrowed to the current year by appending text. For example,
        ' "B_NO=5" with year id 3 becomes "B_NO=5 AND M_BeamUnloadMaster.YEARID=3". An empty or
        ' Nothing SearchParam passes on unchanged, with no year condition.
        If SearchParam = "" Then
        Else
            SearchParam = SearchParam & " AND M_BeamUnloadMaster.YEARID=" & CommonDAL.Get_gYearId
        End If
        Dim objparam(0) As SqlParameter
        objparam(0) = New SqlParameter("@SearchParam", SearchParam)
        ' The procedure receives the whole condition as one string, so the appended year clause
        ' must follow valid SQL for the text already in SearchParam.
        ReturnValue = CInt(SqlHelper.ExecuteScalar(SqlHelper.GetConnection, CommandType.StoredProcedure, "Get_M_BeamUnloadMaster_BeamNo", objparam))
        Return ReturnValue
    End Function
#End Region
End Class
