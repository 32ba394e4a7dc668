' Maps state records onto stored procedures through SqlHelper. Insert and Update send a model's
' country, name, code, remark and active flag and return the @RetVal written by the procedure.
' Delete sends only the key, and GetDataTable returns the first table of the search procedure. No
' state is held between calls.
Imports System.Data
Imports System.Data.SqlClient
Imports DAL
Imports DAL.SqlHelper

Public Class M_State
    Public Function Insert(ByVal objPro As Model.M_State_Model) As Int64
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput

        ' The flag is sent as @Is_Active with an underscore, unlike the @IsActive of the other
        ' masters, so it has to match this procedure's declared name.
        Dim sqlprm() As SqlParameter = {New SqlParameter("@Country_Id", objPro.Country_Id), _
                                        New SqlParameter("@State_Name", objPro.State_Name), _
                                        New SqlParameter("@Remark", objPro.Remark), _
                                        New SqlParameter("@State_Code", objPro.State_Code), _
                                        New SqlParameter("@Is_Active", objPro.Is_Active), _
                                        _RetVal}

        SqlHelper.ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_State_Insert", sqlprm)

        Dim lngRetID As Int64 = Convert.ToInt64(_RetVal.Value)
        Return lngRetID
    End Function

    Public Function Update(ByVal objPro As Model.M_State_Model) As Int64
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput

        ' @State_Id appears only on Update; Insert leaves the key to the procedure.
        Dim sqlprm() As SqlParameter = {New SqlParameter("@State_Id", objPro.State_Id), _
                                        New SqlParameter("@Country_Id", objPro.Country_Id), _
                                        New SqlParameter("@State_Name", objPro.State_Name), _
                                        New SqlParameter("@Remark", objPro.Remark), _
                                        New SqlParameter("@State_Code", objPro.State_Code), _
                                        New SqlParameter("@Is_Active", objPro.Is_Active), _
                                        _RetVal}

        SqlHelper.ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_State_Update", sqlprm)

        ' A DBNull @RetVal makes Convert.ToInt64 throw InvalidCastException, so the procedure has
        ' to set it on every path.
        Dim lngRetID As Int64 = Convert.ToInt64(_RetVal.Value)
        Return lngRetID
    End Function


    Public Shared Function Delete(ByVal _State_Id As Int32) As Int32
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput

        Dim sqlprm() As SqlParameter = {New SqlParameter("@State_Id", _State_Id), _RetVal}
        SqlHelper.ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_State_Delete", sqlprm)

        ' Converting to Int32 throws OverflowException if @RetVal is larger than Int32.MaxValue.
        Delete = Convert.ToInt32(_RetVal.Value)
    End Function

    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim sqlprm() As SqlParameter = {New SqlParameter("@SearchParam", SearchParam)}
        ' Tables(0) throws when the procedure returns no result set, while a search with no
        ' matches gives zero rows.
        Dim DT As DataTable = SqlHelper.ExecuteDataset(GetConnection, CommandType.StoredProcedure, "M_State_GetData", sqlprm).Tables(0)
        Return DT
    End Function
End Class
