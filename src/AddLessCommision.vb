Imports Model
Imports DAL
Imports System.Data.SqlClient

Public Class AddLessCommision

#Region "Save Operation"
    Public Function Insert(ByVal objPro As Model.AddLessCommision_Model) As Int64

        ' VB sizes arrays by upper bound, so objparam(19) holds 20 parameters. To add a field,
        ' raise the bound and move @RetVal to the new last slot, because its value is read back by
        ' that index after the call.
        Dim objparam(19) As SqlParameter

        objparam(0) = New SqlParameter("@Book_Type", objPro.Book_Type)
        objparam(1) = New SqlParameter("@PartyGroup_Id", objPro.PartyGroup_Id)
        objparam(2) = New SqlParameter("@Party_Id", objPro.Party_Id)
        objparam(3) = New SqlParameter("@Quality_Group_Id", objPro.Quality_Group_Id)
        objparam(4) = New SqlParameter("@Quality_Id", objPro.Quality_Id)
        objparam(5) = New SqlParameter("@Color_Id", objPro.Color_Id)
        objparam(6) = New SqlParameter("@Size_Id", objPro.Size_Id)
        objparam(7) = New SqlParameter("@ADDP1", objPro.ADDP1)
        objparam(8) = New SqlParameter("@ADDP2", objPro.ADDP2)
        objparam(9) = New SqlParameter("@ADDP3", objPro.ADDP3)
        objparam(10) = New SqlParameter("@ADDP4", objPro.ADDP4)
        objparam(11) = New SqlParameter("@ADDP5", objPro.ADDP5)
        objparam(12) = New SqlParameter("@ADDP6", objPro.ADDP6)
        objparam(13) = New SqlParameter("@ADDP7", objPro.ADDP7)
        objparam(14) = New SqlParameter("@Commission", objPro.Commission)
        objparam(15) = New SqlParameter("@Rate", objPro.Rate)
        objparam(16) = New SqlParameter("@Remarks", objPro.Remarks)
        objparam(17) = New SqlParameter("@Is_Active", objPro.Is_Active)
        ' The company code comes from CommonDAL rather than from the model, so the row is stamped
        ' with whatever CommonDAL.Get_gCompId reports at the moment of the call.
        objparam(18) = New SqlParameter("@COMPCODE", CommonDAL.Get_gCompId)

        '-- comman parameters
        objparam(19) = New SqlParameter("@RetVal", 0)
        ' InputOutput lets the procedure overwrite the initial 0. If the procedure never assigns
        ' @RetVal, the value read back is still 0.
        objparam(19).Direction = ParameterDirection.InputOutput

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Add_Less_Comm_Set_Insert", objparam)
        ' The result is whatever the procedure placed in @RetVal, not a rows-affected count. The
        ' caller decides what the number means.
        Dim ReturnValue = Convert.ToInt64(objparam(19).Value)
        Return ReturnValue
    End Function
#End Region

#Region "Update Operation"
    Public Function Update(ByVal objPro As Model.AddLessCommision_Model) As Int64

        ' This is the Insert layout shifted by one place, with @Entry_Id at index 0 to pick the
        ' row. Every other parameter moves up one index, so @RetVal ends at index 20 and is read
        ' from there.
        Dim objparam(20) As SqlParameter
        objparam(0) = New SqlParameter("@Entry_Id", objPro.Entry_Id)
        objparam(1) = New SqlParameter("@Book_Type", objPro.Book_Type)
        objparam(2) = New SqlParameter("@PartyGroup_Id", objPro.PartyGroup_Id)
        objparam(3) = New SqlParameter("@Party_Id", objPro.Party_Id)
        objparam(4) = New SqlParameter("@Quality_Group_Id", objPro.Quality_Group_Id)
        objparam(5) = New SqlParameter("@Quality_Id", objPro.Quality_Id)
        objparam(6) = New SqlParameter("@Color_Id", objPro.Color_Id)
        objparam(7) = New SqlParameter("@Size_Id", objPro.Size_Id)
        objparam(8) = New SqlParameter("@ADDP1", objPro.ADDP1)
        objparam(9) = New SqlParameter("@ADDP2", objPro.ADDP2)
        objparam(10) = New SqlParameter("@ADDP3", objPro.ADDP3)
        objparam(11) = New SqlParameter("@ADDP4", objPro.ADDP4)
        objparam(12) = New SqlParameter("@ADDP5", objPro.ADDP5)
        objparam(13) = New SqlParameter("@ADDP6", objPro.ADDP6)
        objparam(14) = New SqlParameter("@ADDP7", objPro.ADDP7)
        objparam(15) = New SqlParameter("@Commission", objPro.Commission)
        objparam(16) = New SqlParameter("@Rate", objPro.Rate)
        objparam(17) = New SqlParameter("@Remarks", objPro.Remarks)
        objparam(18) = New SqlParameter("@Is_Active", objPro.Is_Active)
        objparam(19) = New SqlParameter("@COMPCODE", CommonDAL.Get_gCompId)
        '-- comman parameters
        objparam(20) = New SqlParameter("@RetVal", 0)
        objparam(20).Direction = ParameterDirection.InputOutput

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Add_Less_Comm_Set__Update", objparam)
        Dim ReturnValue = Convert.ToInt64(objparam(20).Value)
        Return ReturnValue
    End Function
#End Region


#Region "Delete Operation"
    Public Shared Function Delete(ByVal _Entry_Id As Integer) As Integer
        Dim objparam(1) As SqlParameter
        objparam(0) = New SqlParameter("@Entry_Id", _Entry_Id)
        '-- comman parameters
        objparam(1) = New SqlParameter("@RetVal", 0)
        objparam(1).Direction = ParameterDirection.InputOutput

        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Add_Less_Comm_Set__Delete", objparam)
        Return Convert.ToInt32(objparam(1).Value)
    End Function
#End Region


#Region "Get Operation"
    ''' <summary>
    ''' The search text and the CommonDAL company id both go to M_Add_Less_Comm_Set__GetData, which
    ''' does the filtering.
    ''' </summary>
    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim dt As DataTable
        Dim objparam(1) As SqlParameter
        objparam(0) = New SqlParameter("@SearchParam", SearchParam)
        objparam(1) = New SqlParameter("@CompId", CommonDAL.Get_gCompId())
        ' Only the first result set is used. If the procedure returns none, Tables(0) throws.
        dt = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Add_Less_Comm_Set__GetData", objparam).Tables(0)
        Return dt
    End Function
#End Region

End Class
