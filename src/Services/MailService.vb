' Sends plain-text feedback mail to the address in the FeedbackEmail app setting. SendFeedback
' builds the subject and body, and Send delivers them and reports success as a Boolean.
Imports NLog
Imports System.Web.Configuration

Namespace Services
Public NotInheritable Class MailService
    Public Shared Function SendFeedback(user As String, subject As String, message As String, Optional isBad As Boolean = False) As Boolean
        Dim subjectPref As String = If(isBad, "Bad", "Good")
        ' Example: isBad True with subject "Login" gives "CI-OOF Feedback (Bad) - Login".
        subject = String.Format("CI-OOF Feedback ({0}) - {1}", subjectPref, subject)
        Dim body As String = message
        body &= vbNewLine & vbNewLine
        body &= String.Format("Email: {0}" & vbNewLine, user)
        Dim MailTo = WebConfigurationManager.AppSettings("FeedbackEmail")
        Return Send(MailTo, subject, body, False)
    End Function

    Private Shared Function Send(address As String, subject As String, body As String, isBodyHtml As Boolean) As Boolean
        Dim success As Boolean = False
        ' Any exception, such as a missing address or an SMTP failure, is swallowed and yields
        ' False. The parameterless SmtpClient takes its host from the application's mail
        ' configuration.
        Try
            Using mail As New System.Net.Mail.MailMessage
                mail.To.Add(address)
                mail.IsBodyHtml = isBodyHtml
                mail.Subject = subject
                mail.Body = body
                Using smtp As New System.Net.Mail.SmtpClient
                    smtp.Send(mail)
                End Using
            End Using
            Return True
        Catch ex As Exception
        End Try
        Return success
    End Function
End Class
End Namespace
