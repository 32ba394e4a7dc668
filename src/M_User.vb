' Wraps the user stored procedures behind typed calls. Most methods build an array of SqlParameter
' values and pass it, with a procedure name, to the DAL.SqlHelper routines on the connection
' string from GetConnection. Each turns the result into a number, a table or a flag. Write calls
' read the procedure's reply from an @RetVal parameter marked InputOutput, so the procedure must
' assign it. The backup region works on GetMasterConnection: it first creates missing master
' procedures from script text the caller supplies, then runs them.
Imports Model
Imports DAL
Imports DAL.SqlHelper
Imports GainLibrary

Public Class M_User
    ''' <summary>
    ''' Used only by DatabaseAttached, whose ToBoolean turns the scalar reply into a Boolean.
    ''' </summary>
    Dim objVal As New Gain

    Function Insert(ByVal objPro As M_User_Model) As Int64
        Dim RetVal As SqlClient.SqlParameter
        RetVal = New SqlClient.SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput

        'Create array of parameters and Add parameters to Array 
        Dim params() As SqlClient.SqlParameter = { _
        New SqlClient.SqlParameter("@User_Id", objPro.User_Id), _
        New SqlClient.SqlParameter("@User_Name", objPro.User_Name), _
        New SqlClient.SqlParameter("@IsActive", objPro.IsActive), _
        New SqlClient.SqlParameter("@Password", objPro.Password), _
        New SqlClient.SqlParameter("@Comp_Id", objPro.Comp_Id), _
        New SqlClient.SqlParameter("@Level_Id", objPro.Level_Id), _
       RetVal _
        }

        'Call ExecuteNonQuery to Insert Record
        ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_User_Insert", params)
        ' Convert.ToInt64 throws if the procedure sets @RetVal to NULL, because DBNull does not
        ' convert to a number.
        Insert = Convert.ToInt64(RetVal.Value)
    End Function

    ''' <summary>
    ''' Matches Insert parameter for parameter and differs only in the procedure name, so a field
    ''' added to the model must be added to both arrays.
    ''' </summary>
    Function Update(ByVal objPro As M_User_Model) As Int64
        Dim RetVal As SqlClient.SqlParameter
        RetVal = New SqlClient.SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput

        'Create array of parameters and Add parameters to Array 
        Dim params() As SqlClient.SqlParameter = { _
       New SqlClient.SqlParameter("@User_Id", objPro.User_Id), _
       New SqlClient.SqlParameter("@User_Name", objPro.User_Name), _
       New SqlClient.SqlParameter("@IsActive", objPro.IsActive), _
      New SqlClient.SqlParameter("@Password", objPro.Password), _
      New SqlClient.SqlParameter("@Comp_Id", objPro.Comp_Id), _
      New SqlClient.SqlParameter("@Level_Id", objPro.Level_Id), _
       RetVal _
        }

        'Call ExecuteNonQuery to Update Record
        ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_User_Update", params)
        Update = Convert.ToInt64(RetVal.Value)
    End Function

    Public Shared Function ChangePassowrd(ByVal uid As Integer, ByVal newpass As String, ByVal oldpass As String) As Int64
        Dim RetVal As SqlClient.SqlParameter
        RetVal = New SqlClient.SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput


        'Create array of parameters and Add parameters to Array 
        Dim params() As SqlClient.SqlParameter = {
        New SqlClient.SqlParameter("@UserID", uid),
        New SqlClient.SqlParameter("@Password", oldpass),
         New SqlClient.SqlParameter("@NewPassword", newpass),
         RetVal _
        }

        'Call ExecuteNonQuery to Change Password
        ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_Users_ChangePass", params)

        Return Convert.ToInt64(RetVal.Value)
    End Function

    Public Shared Function Delete(ByVal _UserID As Integer) As Integer
        Dim RetVal As SqlClient.SqlParameter
        RetVal = New SqlClient.SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput


        'Create array of parameters and Add parameters to Array 
        Dim params() As SqlClient.SqlParameter = {
        New SqlClient.SqlParameter("@UserID", _UserID),
         RetVal _
        }
        'Call ExecuteNonQuery to Delete Record
        ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_Users_Delete", params)
        Return Convert.ToInt32(RetVal.Value)
    End Function

    Public Shared Function CheckLogin(ByVal User As String, ByVal Pass As String, Branch_Id As Integer) As DataTable
        Dim params() As SqlClient.SqlParameter = {
        New SqlClient.SqlParameter("@Login_Name", User),
        New SqlClient.SqlParameter("@Password", Pass),
        New SqlClient.SqlParameter("@Branch_Id", Branch_Id)
        }

        ' An empty connection string returns Nothing instead of a table, so callers must test for
        ' Nothing before reading rows.
        If GetConnection() = String.Empty Then Return Nothing
        Dim dt As DataTable = ExecuteDataTable(GetConnection, CommandType.StoredProcedure, "M_Users_Login", params)
        Return dt
    End Function

    Public Shared Function DEFAULT_FINANCIAL_YEAR() As Int64
        Dim RetVal As New SqlClient.SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput


        'Create array of parameters and Add parameters to Array 
        Dim params() As SqlClient.SqlParameter = {
         RetVal _
        }

        'Call ExecuteNonQuery to get the default financial year
        ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "DEFAULT_FINANCIAL_YEAR", params)

        Return Convert.ToInt64(RetVal.Value)
    End Function

    Public Shared Function GetDataTable(ByVal SearchParam As String) As System.Data.DataTable
        Dim params() As SqlClient.SqlParameter = {
       New SqlClient.SqlParameter("@SearchParam", SearchParam)
        }
        ' Only the first result set is kept; if the procedure returns none, Tables(0) throws
        ' instead of giving an empty table.
        Dim dt As DataTable = ExecuteDataSet(GetConnection, CommandType.StoredProcedure, "M_User_GetData", params).Tables(0)
        Return dt
    End Function

#Region "DB Backup"
    ''' <summary>
    ''' Both arguments are run verbatim as SQL text on the master connection, each only when its
    ''' procedure is absent from sys.procedures. They are therefore expected to be the scripts that
    ''' create Database_Dettach_Attach and DBBackUpAuto.
    ''' </summary>
    Public Function DatabaseAttached(ByVal Attach_Detach As String, ByVal Backup As String) As Boolean
        'CHECK PROCEDURE IF EXITS OR NOT
        Dim dt As DataTable = ExecuteDataset(GetMasterConnection, CommandType.Text, "SELECT 1 FROM sys.procedures WHERE object_id = OBJECT_ID(N'dbo.Database_Dettach_Attach')").Tables(0)
        If dt.Rows.Count = 0 Then
            ExecuteNonQuery(True, GetMasterConnection, CommandType.Text, Attach_Detach, New SqlClient.SqlParameter() {})
        End If

        dt = ExecuteDataset(GetMasterConnection, CommandType.Text, "SELECT 1 FROM sys.procedures WHERE object_id = OBJECT_ID(N'dbo.DBBackUpAuto')").Tables(0)
        If dt.Rows.Count = 0 Then
            ExecuteNonQuery(True, GetMasterConnection, CommandType.Text, Backup, New SqlClient.SqlParameter() {})
        End If

        ' Runs after both existence checks and converts the first column of the first row through
        ' objVal.
        Return objVal.ToBoolean(ExecuteScalar(GetMasterConnection, CommandType.StoredProcedure, "Database_Dettach_Attach"))
    End Function

    Public Shared Function DBBackup() As Integer
        Dim RetVal As New SqlClient.SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput
        ' Unlike DatabaseAttached, this runs DBBackUpAuto on the application connection from
        ' GetConnection, with @RetVal as its only parameter.
        ExecuteNonQuery(True, GetConnection, CommandType.StoredProcedure, "DBBackUpAuto", New SqlClient.SqlParameter() {RetVal})
        Return Convert.ToInt32(RetVal.Value)
    End Function
#End Region

End Class
