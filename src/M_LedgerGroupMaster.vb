' Passes ledger group records to the M_LedgerGroupMaster_* stored procedures and returns each
' procedure's @RetVal or its first result table. Save calls need an instance, while Delete and
' GetDataTable are Shared, and nothing is kept between calls.
Imports Model
Imports System.Data
Imports System.Data.SqlClient
Imports DAL

Public Class M_LedgerGroupMaster
        Public Function Insert(ByVal objPro As M_LedgerGroupMaster_Model) As Long
        ' @RetVal is InputOutput, so its starting 0 is what Insert returns if the procedure never
        ' assigns it.
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        ' Company_Id is taken from the model, not from CommonDAL, so the caller decides which
        ' company the group is saved under.
        Dim params() As SqlParameter = {
                 New SqlParameter("@LedgerGroup_Name", objPro.LedgerGroup_Name),
                 New SqlParameter("@Company_Id", objPro.Company_Id),
                 New SqlParameter("@Remark", objPro.Remark),
                 New SqlParameter("@Active", objPro.Active),
                pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_LedgerGroupMaster_Insert", params)
        Insert = Convert.ToInt64(pRetVal.Value)
        End Function

        Public Function Update(ByVal objPro As M_LedgerGroupMaster_Model) As Long
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        ' LedgerGroup_Id picks the row to change; the remaining fields match Insert's.
        Dim params() As SqlParameter = {
                 New SqlParameter("@LedgerGroup_Id", objPro.LedgerGroup_Id),
                 New SqlParameter("@LedgerGroup_Name", objPro.LedgerGroup_Name),
                 New SqlParameter("@Company_Id", objPro.Company_Id),
                 New SqlParameter("@Remark", objPro.Remark),
                 New SqlParameter("@Active", objPro.Active),
                 pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_LedgerGroupMaster_Update", params)
        ' Read after execution; a NULL in @RetVal makes Convert.ToInt64 throw
        ' InvalidCastException.
        Update = Convert.ToInt64(pRetVal.Value)
        End Function
    Public Shared Function Delete(ByVal _LedgerGroup_Id As Integer) As Integer
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        Dim params() As SqlParameter = {
            New SqlParameter("@LedgerGroup_Id", _LedgerGroup_Id),
            pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_LedgerGroupMaster_Delete", params)
        ' Narrowed to Integer, so a result beyond Int32 range makes Convert.ToInt32 throw
        ' OverflowException.
        Delete = Convert.ToInt32(pRetVal.Value)
    End Function
    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim params() As SqlParameter = {
    New SqlParameter("@SearchParam", SearchParam)
   }
        ' The first result set only; none at all makes Tables(0) throw IndexOutOfRangeException.
        GetDataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_LedgerGroupMaster_GetData", params).Tables(0)
    End Function
End Class
