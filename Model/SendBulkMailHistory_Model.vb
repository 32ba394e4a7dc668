''' <summary>
''' A record of one sent mail: from, to, cc and bcc addresses, subject, body, status text, size,
''' attachment flag and count, remark, SentIP, MACIP and PC name, and branch, entry-by, manager,
''' department and user ids.
''' </summary>
Public Class SendBulkMailHistory_Model
    Public Property FromEmailId As String
    Public Property ToEmailId As String
    Public Property CcEmailId As String
    Public Property BccEmailId As String
    Public Property MailSubject As String
    Public Property MailBody As String
    Public Property MailStatus As String
    Public Property MailSize As Integer
    Public Property IsAttachment As Boolean
    Public Property NoOfAttachment As Integer
    Public Property Remark As String
    Public Property SentIP As String
    Public Property MACIP As String
    Public Property PcName As String
    Public Property BranchId As Integer
    Public Property EntryBy As Integer
    Public Property ManagerId As Integer
    Public Property DeptId As Integer
    Public Property UserId As Integer
End Class
