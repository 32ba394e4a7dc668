' Stores and reads the mail sender settings (address, password, signature and SMTP server details)
' through the MailConfiguration_* stored procedures. Values pass from a MailConfiguration_Model
' straight into parameters. Each method returns @RetVal or the first result table.
Imports Model
Imports System.Data
Imports System.Data.SqlClient
Imports DAL

Public Class MailConfiguration
        Public Function Insert(ByVal objPro As MailConfiguration_Model) As Long
        ' InputOutput with a starting 0: Insert returns 0 if the procedure never assigns @RetVal.
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        ' Insert sends neither ConfigId nor a company, so any key or company for the new row is up
        ' to the procedure.
        Dim params() As SqlParameter = {
                 New SqlParameter("@SenderMailId", objPro.SenderMailId),
                 New SqlParameter("@SenderPwd", objPro.SenderPwd),
                 New SqlParameter("@MailSignature", objPro.MailSignature),
                 New SqlParameter("@SmtpServer", objPro.SmtpServer),
                 New SqlParameter("@SmtpServerPort", objPro.SmtpServerPort),
                 New SqlParameter("@SmtpServerEnableSsl", objPro.SmtpServerEnableSsl),
                pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "MailConfiguration_Insert", params)
        Insert = Convert.ToInt64(pRetVal.Value)
        End Function

        Public Function Update(ByVal objPro As MailConfiguration_Model) As Long
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        ' Update adds ConfigId from the model and the current company from CommonDAL after the
        ' same six fields Insert sends, so the model's ConfigId must be set before calling.
        Dim params() As SqlParameter = {
           New SqlParameter("@SenderMailId", objPro.SenderMailId),
                 New SqlParameter("@SenderPwd", objPro.SenderPwd),
                 New SqlParameter("@MailSignature", objPro.MailSignature),
                 New SqlParameter("@SmtpServer", objPro.SmtpServer),
                 New SqlParameter("@SmtpServerPort", objPro.SmtpServerPort),
                 New SqlParameter("@SmtpServerEnableSsl", objPro.SmtpServerEnableSsl),
                   New SqlParameter("@ConfigId", objPro.ConfigId),
                   New SqlParameter("@CompId", CommonDAL.Get_gCompId),
                 pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "MailConfiguration_Update", params)
        ' A NULL left in @RetVal makes Convert.ToInt64 throw InvalidCastException.
        Update = Convert.ToInt64(pRetVal.Value)
        End Function
    Public Shared Function Delete(ByVal _ConfigId As Integer) As Integer
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        ' Delete sends ConfigId alone, with no company, unlike Update.
        Dim params() As SqlParameter = {
            New SqlParameter("@ConfigId", _ConfigId),
            pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "MailConfiguration_Delete", params)
        ' Narrowed to Integer, so a result outside Int32 range makes Convert.ToInt32 throw
        ' OverflowException.
        Delete = Convert.ToInt32(pRetVal.Value)
    End Function
    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim params() As SqlParameter = {
    New SqlParameter("@SearchParam", SearchParam)
   }
        ' Returns the first result set only; if the procedure yields none, Tables(0) throws
        ' IndexOutOfRangeException.
        GetDataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "MailConfiguration_GetData", params).Tables(0)
    End Function
End Class
