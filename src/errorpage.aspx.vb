' Shows the error text stored in the session under "error" and offers one of two follow-ups. If
' the text contains "access denied" in any letter case, the page shows a form for the mailbox
' password. Saving it stores the encrypted password in mySettingsOof, writes the settings to the
' XML file and returns to logon.aspx. Otherwise the page shows the message with a Copy button that
' copies it in the browser. Its server click logs the text, flashes a confirmation and also
' returns to logon.aspx.
Imports System.Threading
Imports Telerik.Web.UI
Imports NLog

Public Class errorpage
    Inherits BasePage

    Private Log As Logger = LogManager.GetLogger("DashboardPage")
    Private isPasswordMissingException As Boolean

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' A missing session value becomes Nothing. The flag then stays False, so the message panel
        ' is shown.
        Dim lasterror As String = CStr(Session("error"))
        If Not String.IsNullOrEmpty(lasterror) Then
            'Only if we have context of exception to display ...
            isPasswordMissingException = lasterror.ToLower().Contains("access denied")
        Else
            Log.Error("ErrorPage was loaded but no error code was set.")
        End If

        Call setLanguage()
    End Sub

    Protected Sub setLanguage()
        Log.Debug("ErrorPage.aspx setLanguage: Start.")

        ' The password form and the copy panel are mutually exclusive, and both are switched by
        ' the same flag.
        PanelErrorMessage.Visible = Not isPasswordMissingException
        btnSave.Visible = isPasswordMissingException
        btnCopy.Visible = Not isPasswordMissingException
        formSave.Visible = isPasswordMissingException
        formCopyMessage.Visible = Not isPasswordMissingException
        If (Not isPasswordMissingException) Then
            msgExceptionString.Text = $"CI-Oof-Web: {Session("error")}"
            ' The second argument True makes the encoder wrap the text in quotes and escape it, so
            ' quotes in the exception text cannot break the script.
            btnCopy.Attributes("onclick") = "if (navigator.clipboard) { navigator.clipboard.writeText(" &
                System.Web.HttpUtility.JavaScriptStringEncode(msgExceptionString.Text, True) & "); }"
        End If
        lblErrorRaised.Text = "An error has raised"

        ' Example: "fr-FR" gets the English texts, "de-DE" gets English and then German, and
        ' "en-US" skips the block and keeps the texts from the markup.
        If Not gSettings.UserLanguage.ToLower.StartsWith("en") Then
            lblSavePwd.Text = "Please type in password for mailbox and save"
            lblCopyMessage.Text = "Please copy this message and send it to your IT-Desk /Administrator for help"
            btnCopy.Text = "Copy"
            btnSave.Text = "Save"
            If gSettings.UserLanguage.ToLower.StartsWith("de") Then
                lblErrorRaised.Text = "Es ist ein Fehler aufgetreten"
                lblSavePwd.Text = "Passwort für die Mailbox eingeben und speichern."
                lblCopyMessage.Text = "Folgende Fehlerbeschreibung an den zuständigen IT-Desk /Administrator senden"
                btnCopy.Text = "Kopieren"
                btnSave.Text = "Speichern"
            End If

            Log.Debug("ErrorPage.aspx setLanguage: Done.")
        End If
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Dim password As String = txtPwd.Text
        Dim en As New CryptEncrypt
        ' Only the encrypted form is stored in the settings. The whole settings object is then
        ' written to gSettings.XmlFilePath.
        mySettingsOof.INI_CloudServerPass = en.PassWord_Crypt(password)

        Call clsOoFXML.XMLWriterOof(gSettings.XmlFilePath, mySettingsOof)

        Response.Redirect("logon.aspx", True)
    End Sub

    Private Sub btnCopy_Click(sender As Object, e As EventArgs) Handles btnCopy.Click
        Dim message As String = msgExceptionString.Text

        Try
            ' The copy itself runs in the user's browser when the button is clicked.
            Log.Debug("btnCopy_Click: " + message)
        Catch ex As Exception
            Log.Error("btnCopy_Click: " + ex.Message)
        Finally
            ' This always runs, so the user is always redirected.
            If gSettings.UserLanguage.ToLower.StartsWith("de") Then
                ' For a language that is neither German nor English, no message is flashed, but
                ' the redirect still happens.
                FlashInfo("Nachricht wurde in die Zwischenablage kopiert.")
            ElseIf gSettings.UserLanguage.ToLower.StartsWith("en") Then
                FlashInfo("Message copied into the clipboard.")
            End If

            Response.Redirect("logon.aspx", True)
        End Try
    End Sub

End Class
