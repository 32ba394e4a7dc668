' Wraps the M_Area_* stored procedures that create, change, remove and search area records. Insert
' and Update are instance methods that take an M_Area_Model; Delete and GetDataTable are Shared
' and take plain values. Every call runs through SqlHelper on SqlHelper.GetConnection and returns
' the procedure's @RetVal or its first table.
Imports Model
Imports System.Data
Imports System.Data.SqlClient
Imports DAL

Public Class M_Area
        Public Function Insert(ByVal objPro As M_Area_Model) As Long
        ' The procedure's answer comes back in @RetVal; because it starts at 0 and is InputOutput,
        ' a procedure that never sets it makes Insert return 0.
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        Dim params() As SqlParameter = {
                 New SqlParameter("@Area_Name", objPro.Area_Name),
                 New SqlParameter("@Remark", objPro.Remark),
                 New SqlParameter("@IsActive", objPro.IsActive),
                pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Area_Insert", params)
        Insert = Convert.ToInt64(pRetVal.Value)
        End Function

        Public Function Update(ByVal objPro As M_Area_Model) As Long
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        ' Area_Id picks the row to change; the remaining fields are the same ones Insert sends.
        Dim params() As SqlParameter = {
                 New SqlParameter("@Area_Id", objPro.Area_Id),
                 New SqlParameter("@Area_Name", objPro.Area_Name),
                 New SqlParameter("@Remark", objPro.Remark),
                 New SqlParameter("@IsActive", objPro.IsActive),
                 pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Area_Update", params)
        Update = Convert.ToInt64(pRetVal.Value)
    End Function
    Public Shared Function Delete(ByVal _Area_Id As Integer) As Integer
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        Dim params() As SqlParameter = {
            New SqlParameter("@Area_Id", _Area_Id),
            pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Area_Delete", params)
        ' The result is narrowed to Integer, so a returned number outside Int32 range makes
        ' Convert.ToInt32 throw OverflowException.
        Delete = Convert.ToInt32(pRetVal.Value)
    End Function
    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim params() As SqlParameter = {
    New SqlParameter("@SearchParam", SearchParam)
   }
        ' Only the first result set is returned; if the procedure produces none, Tables(0) throws
        ' IndexOutOfRangeException.
        GetDataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Area_GetData", params).Tables(0)
    End Function
End Class
