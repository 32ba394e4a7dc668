' Maps country records onto stored procedures through SqlHelper. The write methods pass parameters
' and hand back the value the procedure places in @RetVal. GetDataTable returns the first table of
' the search procedure. Nothing is cached, so every call goes to the database.
Imports System.Data
Imports System.Data.SqlClient
Imports DAL
Imports DAL.SqlHelper

Public Class M_Country
    Public Function Insert(ByVal objPro As Model.M_Country_Model) As Int64
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput

        ' Only name, remark and active flag go in on insert; any key the procedure produces can
        ' come back only through @RetVal.
        Dim sqlprm() As SqlParameter = {New SqlParameter("@Country_Name", objPro.Country_Name), _
                                        New SqlParameter("@Remark", objPro.Remark), _
                                        New SqlParameter("@IsActive", objPro.IsActive), _
                                        _RetVal}

        SqlHelper.ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_Country_Insert", sqlprm)

        Dim lngRetID As Int64 = Convert.ToInt64(_RetVal.Value)
        Return lngRetID
    End Function

    Public Function Update(ByVal objPro As Model.M_Country_Model) As Int64
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput

        ' Country_Id is the single parameter Update adds over Insert.
        Dim sqlprm() As SqlParameter = {New SqlParameter("@Country_Id", objPro.Country_Id), _
                                        New SqlParameter("@Country_Name", objPro.Country_Name), _
                                        New SqlParameter("@Remark", objPro.Remark), _
                                        New SqlParameter("@IsActive", objPro.IsActive), _
                                        _RetVal}

        SqlHelper.ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_Country_Update", sqlprm)

        Dim lngRetID As Int64 = Convert.ToInt64(_RetVal.Value)
        Return lngRetID
    End Function


    Public Shared Function Delete(ByVal _Country_Id As Int32) As Int32
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput

        Dim sqlprm() As SqlParameter = {New SqlParameter("@Country_Id", _Country_Id), _RetVal}
        SqlHelper.ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_Country_Delete", sqlprm)

        ' Convert.ToInt32 throws on a DBNull @RetVal or on a value past Int32.MaxValue.
        Delete = Convert.ToInt32(_RetVal.Value)
    End Function

    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        ' A Nothing SearchParam leaves the parameter without a value, so the call succeeds only if
        ' the procedure declares a default for @SearchParam.
        Dim sqlprm() As SqlParameter = {New SqlParameter("@SearchParam", SearchParam)}
        Dim DT As DataTable = SqlHelper.ExecuteDataset(GetConnection, CommandType.StoredProcedure, "M_Country_GetData", sqlprm).Tables(0)
        Return DT
    End Function

End Class
