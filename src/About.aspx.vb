Public Class About
    Inherits BasePage
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        pnlMainButtons.Visible = True

        setLanguage()

        lblVersion.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.LocalVersion) & " " & myVersion
        lblCopyRight.Text = myCopyright

        If Not IsPostBack() Then

        End If
    End Sub


    Protected Sub setLanguage()

        btnCancel.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCancel)
        If gSettings.UserLanguage.ToLower.StartsWith("en") Then

        ElseIf gSettings.UserLanguage.ToLower.StartsWith("de") Then

        End If

    End Sub

    Private Sub btnCancel_ServerClick(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Passing True ends the response, so no later page processing runs.
        Response.Redirect("~/", True)
    End Sub

End Class
