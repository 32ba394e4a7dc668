' Wraps stored procedures that save, remove and read per-user, per-form permission flags for view,
' add, edit and delete. Insert and Update copy a Roll_Permission_Model into SqlParameters, run a
' procedure through SqlHelper on a connection from SqlHelper.GetConnection, and return the value
' the procedure leaves in @RetVal. Delete and the two readers are Shared and need no instance.
Imports System.Data.SqlClient
Imports Model
Imports DAL

Public Class Roll_Permission
    
    Public Function Insert(ByVal objPro As Roll_Permission_Model) As Int64

        ' @RetVal is InputOutput so the procedure can overwrite it. It is read only after
        ' ExecuteNonQuery returns, and Convert.ToInt64 fails if it comes back as DBNull.
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput

        Dim param() As SqlParameter = {
       New SqlParameter("@UserID", objPro.UserID),
       New SqlParameter("@FormID", objPro.FormID),
       New SqlParameter("@Can_View", objPro.Can_View),
       New SqlParameter("@Can_Add", objPro.Can_Add),
       New SqlParameter("@Can_Edit", objPro.Can_Edit),
       New SqlParameter("@Can_Delete", objPro.Can_Delete),
       New SqlParameter("@COMPID", CommonDAL.Get_gCompId()),
         RetVal
        }


        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "Roll_Permission_Insert", param)
        Return Convert.ToInt64(RetVal.Value)
    End Function
    Public Function Update(ByVal objPro As Roll_Permission_Model) As Int64

        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput

        ' UserID and FormID identify the row here, and unlike Insert no @COMPID is sent.
        Dim param() As SqlParameter = {
        New SqlParameter("@UserID", objPro.UserID),
        New SqlParameter("@FormID", objPro.FormID),
        New SqlParameter("@Can_View", objPro.Can_View),
 New SqlParameter("@Can_Add", objPro.Can_Add),
 New SqlParameter("@Can_Edit", objPro.Can_Edit),
 New SqlParameter("@Can_Delete", objPro.Can_Delete),
        RetVal
          }


        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "Roll_Permission_Update", param)
        Return Convert.ToInt64(RetVal.Value)
    End Function
    Public Shared Function Delete(ByVal _User_ID As Integer) As Integer
        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput

        Dim param() As SqlParameter = {
          New SqlParameter("@User_ID", _User_ID),
          New SqlParameter("@COMPID", CommonDAL.Get_gCompId()),
          RetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "Roll_Permission_Delete", param)
        Return Convert.ToInt32(RetVal.Value)
    End Function

    Public Shared Function GetUserPermission(uid As Integer) As DataTable

        Dim param() As SqlParameter = {
          New SqlParameter("@Userid", uid)
        }
        ' Only the first result set is kept. A procedure that returns no result set makes
        ' Tables(0) throw.
        Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "Roll_Permission_GetData", param).Tables(0)
        Return dt
    End Function

    Public Shared Function GetAllFormName(Uid As Integer) As DataTable

        Dim param() As SqlParameter = {
          New SqlParameter("@UserID", Uid),
          New SqlParameter("@COMPID", CommonDAL.Get_gCompId())
    }
        Dim dt As DataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "Form_Master_GetData", param).Tables(0)
        Return dt
    End Function

End Class
