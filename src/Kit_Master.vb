Imports Model
Imports System.Data
Imports System.Data.SqlClient
Imports DAL

''' <summary>
''' Business calls for kit records. Each method runs one stored procedure and checks nothing of its
''' own.
''' </summary>
Public Class Kit_Master
        Public Function Insert(ByVal objPro As Kit_Master_Model) As Long
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        ' InputOutput lets the value the procedure assigns come back in pRetVal. If the procedure
        ' never sets it, the 0 sent in comes back.
        pRetVal.Direction = ParameterDirection.InputOutput
        ' For a stored procedure these are matched by name, so their order in the array does not
        ' matter, but pRetVal must be in the array or its value never comes back.
        Dim params() As SqlParameter = {
                 New SqlParameter("@Kit_Name", objPro.Kit_Name),
                 New SqlParameter("@Comp_Id", CommonDAL.Get_gCompId),
                                        New SqlParameter("@Dt_Detail", objPro._Dt_Detail),
                pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "Kit_Master_Insert", params)
        ' Only valid after the call. A NULL @RetVal makes Convert.ToInt64 throw.
        Insert = Convert.ToInt64(pRetVal.Value)
        End Function

        Public Function Update(ByVal objPro As Kit_Master_Model) As Long
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        Dim params() As SqlParameter = {
                 New SqlParameter("@Kit_id", objPro.Kit_id),
                 New SqlParameter("@Kit_Name", objPro.Kit_Name),
                 New SqlParameter("@Comp_Id", CommonDAL.Get_gCompId),
                                        New SqlParameter("@Dt_Detail", objPro._Dt_Detail),
                 pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "Kit_Master_Update", params)
        Update = Convert.ToInt64(pRetVal.Value)
        End Function
    ''' <summary>
    ''' This is Shared, unlike Insert and Update, so callers need no instance. Only the search text
    ''' goes in, with no company id, and the first result set comes back.
    ''' </summary>
    Public Shared Function POPup_KIT(ByVal SearchParam As String) As DataTable
        Dim params() As SqlParameter = {
     New SqlParameter("@SearchParam", SearchParam)
    }
        POPup_KIT = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "POPup_KIT", params).Tables(0)
    End Function
    Public Shared Function Delete(ByVal _Kit_id As Integer) As Integer
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        Dim params() As SqlParameter = {
            New SqlParameter("@Kit_id", _Kit_id),
            pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "Kit_Master_Delate", params)
        Delete = Convert.ToInt32(pRetVal.Value)
    End Function
    ''' <summary>
    ''' GetDataTable and GET_Kit_Detail build the same two parameters and differ only in the
    ''' procedure they run, M_Kit_GetData or GET_Kit_Detail. Each returns just the first result set.
    ''' </summary>
    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim params() As SqlParameter = {
    New SqlParameter("@SearchParam", SearchParam),
    New SqlParameter("@CompId", CommonDAL.Get_gCompId)
   }
        GetDataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Kit_GetData", params).Tables(0)
    End Function
    Public Shared Function GET_Kit_Detail(ByVal SearchParam As String) As DataTable
        Dim params() As SqlParameter = {
        New SqlParameter("@SearchParam", SearchParam),
        New SqlParameter("@CompId", CommonDAL.Get_gCompId)
   }
        ' Tables(0) throws if the procedure returns no result set.
        GET_Kit_Detail = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "GET_Kit_Detail", params).Tables(0)
    End Function
End Class
