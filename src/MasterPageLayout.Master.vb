' Runs the site frame around each page. On the first request it localizes labels, the feedback
' form and the menus through clr(gSettings.UserLanguage), builds the language combo and sets menu
' visibility from settings and session flags. Init hides FlashMessage controls in the parent
' master's tree. Choosing a language stores it in a cookie, gSettings and the session, then runs
' the current page path again so the next load uses it. The skin manager events trim the skin
' chooser to a fixed list and size it, and the feedback button mails the form from the selected
' user's address.
Imports Telerik.Web.UI
Imports galnetix.clsLanguageStringContainer

Public Class MasterPageLayout
    Inherits System.Web.UI.MasterPage

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' Master here is the parent master page, so the walk starts at its control tree, not this
        ' master's own.
        NotShowParentFlashMessageControls(Master.Controls)
    End Sub

    Private Sub RadSkinManager1_PreRender(sender As Object, e As EventArgs) Handles RadSkinManager1.PreRender
        Try
            Dim myRadCbSkins As RadComboBox
            Dim myRadCb As RadComboBox

            ' The check below compares against the entries of this comma-joined text, so only a
            ' skin name that matches an entry exactly is kept.
            Dim skins As String = "default,metro,metrotouch,bootstrap,glow,material,office2010blue,office2010silver,office2010black,simple,sunset"
            ' If the chooser is not found, myRadCb is Nothing and the loop throws, which ends the
            ' Try and leaves the list unchanged.
            myRadCbSkins = RadSkinManager1.FindControl("SkinChooser")

            myRadCb = myRadCbSkins
            ' The loop runs backwards so that removing item i only shifts items that have already
            ' been checked. Removing while counting up would skip the item after each removal.
            For i As Integer = myRadCb.Items.Count - 1 To 0 Step -1
                ' The item text is lowercased before the lookup, so "Metro" or "MetroTouch" match
                ' their entries. Any name not in the list, e.g. "Vista", is removed.
                If (Array.IndexOf(skins.Split(","c), myRadCb.Items(i).Text.ToLower()) < 0) Then
                    myRadCb.Items(i).Remove()
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Texts and combo items are built only on the first request. Postbacks keep what the
        ' controls already hold.
        If Not IsPostBack Then

            SetLanguage()

            ' ''Feedback
            FeedbackSubjectRequiredFieldValidator.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.InputRequired)
            FeedbackMessageRequiredFieldValidator.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.InputRequired)
            FeedbackGoodBadValidator.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.InputRequired)
            FeedbackSubjectLabel.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSubject)
            FeedbackMessageLabel.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sMessage)
            FeedbackSendButton.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSendFeedBack)

            'Lang Combobox

            RadCbLang.Items.Clear()

            Dim item1 = New RadComboBoxItem()
            item1.Text = "Deutsch"
            item1.Value = "de"
            If Session("UserLanguage") = "de" Then
                item1.Selected = True
            End If
            RadCbLang.Items.Add(item1)

            item1 = New RadComboBoxItem()
            item1.Text = "English"
            item1.Value = "en"
            If Session("UserLanguage") = "en" Then
                item1.Selected = True
            End If
            RadCbLang.Items.Add(item1)

            For i As Integer = 0 To mySettingsOof.INI_DefineLanguage.Count - 1
                item1 = New RadComboBoxItem()
                item1.Text = mySettingsOof.INI_DefineLanguage.Item(i).Description
                item1.Value = mySettingsOof.INI_DefineLanguage.Item(i).Recognition.ToLower
                ' A configured language whose lowered Recognition equals a value already in the
                ' list, e.g. "DE" matching the fixed "de", is still added but not selected. Only
                ' the first matching item is marked selected.
                If Session("UserLanguage") = item1.Value AndAlso RadCbLang.Items.FindItemByValue(item1.Value) Is Nothing Then
                    item1.Selected = True
                End If
                RadCbLang.Items.Add(item1)
            Next

            verticalMenu.FindItemByValue("rbpdelegates").Visible = gSettings.GlobalSettings.AllowDelegateAccess
            ' Storing an explicit False lets later requests read the flag without a missing entry.
            ' Without the flag, the config and dashboard items stay hidden.
            If Session("isMaster") Is Nothing Then
                Session("isMaster") = False
            End If
            verticalMenu.FindItemByValue("rbconfig").Visible = Session("isMaster")
            verticalMenu.FindItemByValue("rbdashboard").Visible = Session("isMaster")
        End If
    End Sub


    ''' <summary>
    ''' Recursion stops at ContentPlaceHolder controls. A placeholder can itself be hidden if it is
    ''' a FlashMessage, but FlashMessage controls inside it (the content page's own) stay visible.
    ''' </summary>
    Private Sub NotShowParentFlashMessageControls(ByVal controls As System.Web.UI.ControlCollection)
        For Each c As System.Web.UI.Control In controls
            If TypeOf c Is FlashMessage Then
                c.Visible = False
            End If
            If Not TypeOf c Is System.Web.UI.WebControls.ContentPlaceHolder Then
                NotShowParentFlashMessageControls(c.Controls)
            End If
        Next
    End Sub

    Private Sub RadCbLang_SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs) Handles RadCbLang.SelectedIndexChanged
        Dim newValue As String = e.Value
        ' The same lowered value goes to the cookie, gSettings and the session. Page_Load selects
        ' the combo item from the session copy, and the texts are read through gSettings.
        Call setCookieValue(Request, Response, Cookies.Cookie_Value, "userLang", newValue.ToLower)
        gSettings.UserLanguage = newValue.ToLower()
        Session("UserLanguage") = newValue.ToLower()

        ' Server.Transfer ends the current response, so the page at the same path is built again
        ' in the new language and no code after this line runs.
        Server.Transfer(Request.FilePath)
    End Sub

    Private Sub SetLanguage()
        Try

            '' Master page localization
            ltSettings.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSettings)
            radlblLang.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sLanguange)
            radlblSkin.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDesign)

            ' Parameter: be able to Hide FeedBack and Info Button
            Try
                ' The node is looked up by its English text, so this must run before its Text is
                ' replaced. If the node is missing, the next line throws and only this inner Try
                ' is skipped.
                Dim const_Info As NavigationNode = topNavigation.FindNodeByText("About")
                const_Info.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAbout)
                ' The node is hidden only when the key exists and converts to False, e.g. "false".
                ' A missing key keeps it visible, and a value CBool cannot convert throws into the
                ' inner Catch, so the node also stays visible.
                If System.Configuration.ConfigurationManager.AppSettings("visibleInfoButton") IsNot Nothing AndAlso Not CBool(System.Configuration.ConfigurationManager.AppSettings("visibleInfoButton")) Then
                    const_Info.Visible = False
                End If
            Catch ex As Exception
                ' do nothing
            End Try

            Try
                Dim const_FeedBack As NavigationNode = topNavigation.FindNodeByText("")
                If System.Configuration.ConfigurationManager.AppSettings("visibleFeedBackButton") IsNot Nothing AndAlso Not CBool(System.Configuration.ConfigurationManager.AppSettings("visibleFeedBackButton")) Then
                    const_FeedBack.Visible = False
                End If

            Catch ex As Exception
                ' do nothing
            End Try

            Try
                ' Both lookups use the English texts. A missing node ends this inner Try without
                ' stopping the menu localization below.
                topNavigation.FindNodeByText("Settings").Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSettings)
                topNavigation.FindNodeByText("Sign Out").Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSignOut)
            Catch ex As Exception
            End Try

            ' These lookups sit outside the inner Try blocks. A missing menu item throws to the
            ' outer Catch, and the items after it keep their markup text.
            verticalMenu.FindItemByValue("rbphome").Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sHome)
            verticalMenu.FindItemByValue("rbdashboard").Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDashboard)
            verticalMenu.FindItemByValue("rbpothermailbox").Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sOtherMailbox)
            verticalMenu.FindItemByValue("rbpdelegates").Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDelegates)
            verticalMenu.FindItemByValue("rbconfig").Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sOptionsGoto)

            If gSettings.UserLanguage.ToLower().StartsWith("en") Then
            Else
                If gSettings.UserLanguage.ToLower().StartsWith("de") Then
                End If
            End If
        Catch mistake As Exception
            ' The error text goes into the same session key the feedback handler uses for its
            ' success message.
            Session("flashmessage") = mistake.Message
        End Try
    End Sub

    Private Sub RadSkinManager1_Load(sender As Object, e As EventArgs) Handles RadSkinManager1.Load
        ' GetSkinChooser is cast to RadDataBoundControl only to set its width to half of its
        ' container.
        DirectCast(DirectCast(sender, RadSkinManager).GetSkinChooser, RadDataBoundControl).Width = Unit.Percentage(50)
    End Sub

    Protected Sub FeedbackSendButton_Click(sender As Object, e As EventArgs) Handles FeedbackSendButton.Click

        ' With no selected user nothing is sent and the form keeps its input.
        If Not gSettings.mySelected_user Is Nothing Then
            Dim emailadresse As String = gSettings.mySelected_user.Mail

            If (FeedbackBadButton.Checked) Then
            End If
            ' The flash values are set and the form is reset only when SendFeedback returns True.
            ' On False no message is set and the input stays.
            If (Services.MailService.SendFeedback(emailadresse, FeedbackSubjectTextbox.Text, FeedbackMessageTextbox.Text, False)) Then
                Session("flashtype") = "success"
                Session("flashmessage") = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.FeedbackWasSent)
                FeedbackBadButton.Checked = False
                FeedbackGoodButton.Checked = False
                FeedbackMessageTextbox.Text = ""
                FeedbackSubjectTextbox.Text = ""
            End If
        End If
    End Sub
End Class
