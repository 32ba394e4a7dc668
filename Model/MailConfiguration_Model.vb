''' <summary>
''' Settings for sending mail: sender address and password, signature, SMTP server, port and SSL
''' switch, and ConfigId; an unset port reads 0.
''' </summary>
Public Class MailConfiguration_Model
    Public Property SenderMailId As String
    Public Property SenderPwd As String
    Public Property MailSignature As String
    Public Property SmtpServer As String
    Public Property SmtpServerPort As Integer
    Public Property SmtpServerEnableSsl As Boolean
    Public Property ConfigId As Integer
End Class
