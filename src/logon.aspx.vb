''' <summary>
''' The start of a visit. The original host signed the user in through Windows and handed the login
''' on; that sign-in is a host service and is not rebuilt: this page trusts the login that is typed
''' in (sAMAccountName or mail), resolves the user and opens the overview.
''' </summary>
Public Class LogonPage
    Inherits BasePage

    Protected Overrides Sub OnInit(e As EventArgs)
        ' Opening this page (not its own post-back) ends the signed-in session: Sign out. The
        ' query string (?om=, ?aL=) stays with the page.
        If Not IsPostBack Then Session.Clear()
        MyBase.OnInit(e)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lblLogin.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sEmailOrUserName)
        btnLogin.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sLogin)
    End Sub

    Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        Dim login As String = txtLogin.Text.Trim
        If String.IsNullOrEmpty(login) Then
            lblMessage.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgUsernameIsEmpty)
            Return
        End If

        ' The user is set before the settings are read, so that ReadSettings finds the user's
        ' entry in the users table (isMaster, isSuperMaster, UserShowOnlyThisGrp).
        Dim user As OofUser = Nothing
        Try
            user = UserFromAnyWhere.Instance.GetUserBysAmAccountName(login)
        Catch ex As Exception
            ' As ReadSettings does: the error page shows the error and, on "access denied", asks
            ' for the mailbox password.
            Session("error") = ex.Message
            Response.Redirect("errorpage.aspx", True)
        End Try
        If user Is Nothing OrElse String.IsNullOrEmpty(user.Mail) Then
            lblMessage.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.UserNotFound)
            Return
        End If
        gSettings.mySelected_user = user
        gSettings.ReadSettings(Context)

        If Request.QueryString("om") IsNot Nothing Then Session("OpenOtherMailbox") = Request.QueryString("om")
        Response.Redirect("default.aspx", True)
    End Sub

End Class
