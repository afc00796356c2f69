Imports System.Net.Mail
Imports NLog

''' <summary>
''' Notification mails to the address in the settings (MailTo), through the settings' mail server
''' as modBase.PlainTextAuthentication sends them, or, when no server is set, through the
''' system.net/mailSettings of the configuration.
''' </summary>
Public NotInheritable Class SendMail

    Private Shared Log As Logger = LogManager.GetLogger("SendMail")

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Sends a plain-text notification. The subject is "[kind] subject", the body holds text,
    ''' info and extra, one a line. Nothing is sent without a MailTo; a failure is logged only.
    ''' </summary>
    Public Shared Sub cc(ByVal subject As String, ByVal text As String, ByVal info As String, ByVal kind As String, ByVal extra As String)
        Try
            Dim cSettings As Settings = gSettings.GlobalSettings
            If cSettings Is Nothing OrElse String.IsNullOrEmpty(cSettings.MailTo) Then
                Log.Warn("cc: no MailTo set, not sent: " & subject)
                Exit Sub
            End If

            Dim sSubject As String = If(String.IsNullOrEmpty(kind), subject, "[" & kind & "] " & subject)
            Dim sBody As String = String.Join(vbCrLf, New String() {text, info, extra}.Where(Function(x) Not String.IsNullOrEmpty(x)))

            If Not String.IsNullOrEmpty(cSettings.MailServer) Then
                PlainTextAuthentication(cSettings.MailServer, cSettings.MailUser, cSettings.MailPass, cSettings.MailTo, cSettings.MailFrom, sSubject, sBody)
            Else
                Using mail As New MailMessage()
                    If Not String.IsNullOrEmpty(cSettings.MailFrom) Then mail.From = New MailAddress(cSettings.MailFrom)
                    mail.To.Add(cSettings.MailTo)
                    mail.Subject = sSubject
                    mail.Body = sBody
                    mail.IsBodyHtml = False
                    Using smtp As New SmtpClient()
                        smtp.Send(mail)
                    End Using
                End Using
            End If
        Catch ex As Exception
            Log.Error(ex, "cc: " & subject)
        End Try
    End Sub

End Class
