' Sends city records to their stored procedures through SqlHelper. Insert, Update and Delete pass
' parameters and return whatever the procedure writes into @RetVal, while GetDataTable returns the
' first table of the search procedure. Each city carries both a Country_Id and a State_Id, and
' both are passed exactly as the model holds them.
Imports System.Data
Imports System.Data.SqlClient
Imports DAL
Imports DAL.SqlHelper

Public Class M_City
    Public Function Insert(ByVal objPro As Model.M_City_Model) As Int64
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput

        ' Insert sends no City_Id, so the key is left to the procedure, while Update adds @City_Id
        ' to pick the row.
        Dim sqlprm() As SqlParameter = {New SqlParameter("@Country_Id", objPro.Country_Id), _
                                        New SqlParameter("@State_Id", objPro.State_Id), _
                                        New SqlParameter("@City_Name", objPro.City_Name), _
                                        New SqlParameter("@Remark", objPro.Remark), _
                                        New SqlParameter("@IsActive", objPro.IsActive), _
                                        _RetVal}

        SqlHelper.ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_City_Insert", sqlprm)

        Dim lngRetID As Int64 = Convert.ToInt64(_RetVal.Value)
        Return lngRetID
    End Function

    Public Function Update(ByVal objPro As Model.M_City_Model) As Int64
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput

        Dim sqlprm() As SqlParameter = {New SqlParameter("@City_Id", objPro.City_Id), _
                                        New SqlParameter("@Country_Id", objPro.Country_Id), _
                                        New SqlParameter("@State_Id", objPro.State_Id), _
                                        New SqlParameter("@City_Name", objPro.City_Name), _
                                        New SqlParameter("@Remark", objPro.Remark), _
                                        New SqlParameter("@IsActive", objPro.IsActive), _
                                        _RetVal}

        SqlHelper.ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_City_Update", sqlprm)

        Dim lngRetID As Int64 = Convert.ToInt64(_RetVal.Value)
        Return lngRetID
    End Function


    Public Shared Function Delete(ByVal _City_Id As Int32) As Int32
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput

        Dim sqlprm() As SqlParameter = {New SqlParameter("@City_Id", _City_Id), _RetVal}
        SqlHelper.ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_City_Delete", sqlprm)

        ' Narrowing to Int32 throws OverflowException if @RetVal exceeds Int32.MaxValue, whereas
        ' Insert and Update read it as Int64.
        Delete = Convert.ToInt32(_RetVal.Value)
    End Function

    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim sqlprm() As SqlParameter = {New SqlParameter("@SearchParam", SearchParam)}
        ' Tables(0) throws IndexOutOfRangeException if the procedure returns no result set. A
        ' search that matches nothing still yields a table with zero rows.
        Dim DT As DataTable = SqlHelper.ExecuteDataset(GetConnection, CommandType.StoredProcedure, "M_City_GetData", sqlprm).Tables(0)
        Return DT
    End Function
End Class
