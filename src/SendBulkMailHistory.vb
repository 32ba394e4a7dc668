' Records one sent bulk e-mail in a history table. It passes every field of a
' SendBulkMailHistory_Model to the SendBulkMailHistory_Insert procedure and returns the value the
' procedure leaves in the InputOutput @RetVal.
Imports System.Data.SqlClient
Imports Model
Imports DAL

Public Class SendBulkMailHistory

    Public Function Insert(ByVal objPro As SendBulkMailHistory_Model) As Int64

        Dim RetVal As New SqlParameter("@RetVal", 0)
        RetVal.Direction = ParameterDirection.InputOutput

        ' Model values go through unchanged, including recipient lists, body and sender details
        ' such as SentIP, MACIP and PcName. SqlClient binds stored-procedure parameters by name,
        ' so each name here must match the procedure's exactly.
        Dim param() As SqlParameter = {
       New SqlParameter("@FromEmailId", objPro.FromEmailId),
       New SqlParameter("@ToEmailId", objPro.ToEmailId),
       New SqlParameter("@CcEmailId", objPro.CcEmailId),
       New SqlParameter("@BccEmailId", objPro.BccEmailId),
       New SqlParameter("@MailSubject", objPro.MailSubject),
       New SqlParameter("@MailBody", objPro.MailBody),
       New SqlParameter("@MailStatus", objPro.MailStatus),
       New SqlParameter("@MailSize", objPro.MailSize),
       New SqlParameter("@IsAttachment", objPro.IsAttachment),
       New SqlParameter("@NoOfAttachment", objPro.NoOfAttachment),
       New SqlParameter("@Remark", objPro.Remark),
       New SqlParameter("@SentIP", objPro.SentIP),
       New SqlParameter("@MACIP", objPro.MACIP),
       New SqlParameter("@PcName", objPro.PcName),
       New SqlParameter("@BranchId", objPro.BranchId),
       New SqlParameter("@EntryBy", objPro.EntryBy),
       New SqlParameter("@ManagerId", objPro.ManagerId),
       New SqlParameter("@DeptId", objPro.DeptId),
         New SqlParameter("@UserId", objPro.UserId),
         RetVal
        }


        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "SendBulkMailHistory_Insert", param)
        Return Convert.ToInt64(RetVal.Value)
    End Function

End Class
