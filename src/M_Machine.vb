' Passes machine records to the M_Machine_* stored procedures, which save, remove and search them.
' Insert and Update send an M_Machine_Model and return @RetVal as Long. Delete returns it as
' Integer, and GetDataTable returns the first result table.
Imports Model
Imports System.Data
Imports System.Data.SqlClient
Imports DAL

Public Class M_Machine
        Public Function Insert(ByVal objPro As M_Machine_Model) As Long
        ' The starting 0 is returned unchanged if the procedure leaves @RetVal unset.
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        ' Khata_Id is passed straight from the model with no check here, so any value the model
        ' holds reaches the procedure.
        Dim params() As SqlParameter = {
                 New SqlParameter("@Machine_Name", objPro.Machine_Name),
                 New SqlParameter("@Remark", objPro.Remark),
                 New SqlParameter("@Khata_Id", objPro.Khata_Id),
                 New SqlParameter("@IsActive", objPro.IsActive),
                pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Machine_Insert", params)
        Insert = Convert.ToInt64(pRetVal.Value)
        End Function

        Public Function Update(ByVal objPro As M_Machine_Model) As Long
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        ' Machine_Id selects the row; every other field is sent again, so the model must hold
        ' current values for all of them.
        Dim params() As SqlParameter = {
                 New SqlParameter("@Machine_Id", objPro.Machine_Id),
                 New SqlParameter("@Machine_Name", objPro.Machine_Name),
                 New SqlParameter("@Remark", objPro.Remark),
                 New SqlParameter("@Khata_Id", objPro.Khata_Id),
                 New SqlParameter("@IsActive", objPro.IsActive),
                 pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Machine_Update", params)
        ' A NULL @RetVal makes Convert.ToInt64 throw InvalidCastException.
        Update = Convert.ToInt64(pRetVal.Value)
        End Function
    Public Shared Function Delete(ByVal _Machine_Id As Integer) As Integer
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        Dim params() As SqlParameter = {
            New SqlParameter("@Machine_Id", _Machine_Id),
            pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Machine_Delete", params)
        ' A returned value outside Int32 range makes Convert.ToInt32 throw OverflowException.
        Delete = Convert.ToInt32(pRetVal.Value)
    End Function
    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim params() As SqlParameter = {
    New SqlParameter("@SearchParam", SearchParam)
   }
        ' Only Tables(0) is returned; a procedure with no result set makes this throw
        ' IndexOutOfRangeException.
        GetDataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Machine_GetData", params).Tables(0)
    End Function
End Class
