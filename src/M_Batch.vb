' Wraps the batch master's stored procedures. Insert and Update copy a model's fields into named
' parameters and run the procedure through SqlHelper.ExecuteNonQuery on the GetConnection
' connection, then read the answer back from the @RetVal parameter. Delete does the same with only
' the key. GetDataTable and GetMaxNo run query procedures through ExecuteDataset and use the first
' result table. No state is kept between calls, so the methods can be called in any order.
Imports System.Data
Imports System.Data.SqlClient
Imports DAL
Imports DAL.SqlHelper

Public Class M_Batch
    Public Function Insert(ByVal objPro As Model.M_Batch_Model) As Int64
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        ' InputOutput lets the procedure write its result into @RetVal, which is read only after
        ' ExecuteNonQuery returns.
        _RetVal.Direction = ParameterDirection.InputOutput

        ' Batch_Id is taken from the model on insert too, so the caller supplies the key. For a
        ' stored procedure SqlClient matches parameters by name, so their order in this array does
        ' not matter.
        Dim sqlprm() As SqlParameter = {New SqlParameter("@Batch_Id", objPro.Batch_Id), _
                                        New SqlParameter("@Batch_Name", objPro.Batch_Name), _
                                        New SqlParameter("@IsActive", objPro.IsActive), _
                                        New SqlParameter("@Remark", objPro.Remark), _
                                        New SqlParameter("@MfgDate", objPro.MfgDate), _
                                        New SqlParameter("@ExpDate", objPro.ExpDate), _
                                        _RetVal}

        SqlHelper.ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_Batch_Insert", sqlprm)

        ' If the procedure leaves @RetVal NULL, Value is DBNull and Convert.ToInt64 throws
        ' InvalidCastException.
        Dim lngRetID As Int64 = Convert.ToInt64(_RetVal.Value)
        Return lngRetID
    End Function

    Public Function Update(ByVal objPro As Model.M_Batch_Model) As Int64
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput

        Dim sqlprm() As SqlParameter = {New SqlParameter("@Batch_Id", objPro.Batch_Id), _
                                        New SqlParameter("@Batch_Name", objPro.Batch_Name), _
                                        New SqlParameter("@IsActive", objPro.IsActive), _
                                        New SqlParameter("@Remark", objPro.Remark), _
                                        New SqlParameter("@MfgDate", objPro.MfgDate), _
                                        New SqlParameter("@ExpDate", objPro.ExpDate), _
                                        _RetVal}

        SqlHelper.ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_Batch_Update", sqlprm)

        Dim lngRetID As Int64 = Convert.ToInt64(_RetVal.Value)
        Return lngRetID
    End Function


    Public Shared Function Delete(ByVal _Batch_Id As Int32) As Int32
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput

        Dim sqlprm() As SqlParameter = {New SqlParameter("@Batch_Id", _Batch_Id), _RetVal}
        SqlHelper.ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_Batch_Delete", sqlprm)

        Delete = Convert.ToInt32(_RetVal.Value)
    End Function

    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim sqlprm() As SqlParameter = {New SqlParameter("@SearchParam", SearchParam)}
        Dim DT As DataTable = SqlHelper.ExecuteDataset(GetConnection, CommandType.StoredProcedure, "M_Batch_GetData", sqlprm).Tables(0)
        Return DT
    End Function

    Public Shared Function GetMaxNo() As Int32
        Dim DT_Max As DataTable = SqlHelper.ExecuteDataset(GetConnection, CommandType.StoredProcedure, "M_Batch_GetMaxOrder").Tables(0)
        ' The first cell of the first row is converted through its text, so 42 becomes "42" and
        ' then 42. A NULL cell gives an empty string and a FormatException, and an empty table
        ' throws at Rows(0).
        GetMaxNo = Convert.ToInt32(DT_Max.Rows(0)(0).ToString)
    End Function


End Class
