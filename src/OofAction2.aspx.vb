' Drives the forwarding step of an out-of-office wizard. It loads the forward settings of the
' shared modBase.gSettings.Item into checkboxes or radio buttons, lets the user pick a recipient
' from a global address list search, and writes the choices back to Item before redirecting to
' OofAction3.aspx. Page_Load fills the form only on the first request. Click and change handlers
' then adjust the controls, and Page_LoadComplete applies the ModParam preselect and lock switches
' before copying the final checkbox states into helper literals. FillItem and
' cbForward_CheckedChanged read those literals on a later post, and panel visibility, search
' results and the last chosen delegate are kept across posts in Session and a cookie.
Imports Telerik.Web.UI
Imports NLog

Public Class OofAction2Page
    Inherits BasePage
    ''' <summary>
    ''' Named logger used for the debug traces of the forward settings and for the warning logged
    ''' when an address list search fails.
    ''' </summary>
    Dim Log As NLog.Logger = LogManager.GetLogger("OofAction2Page")
    ''' <summary>
    ''' startTime, EndTime, elapsedTicks and elapsedSpan only serve to time an address list search;
    ''' DisplayGALUSers resets startTime just before calling the web service and reports
    ''' elapsedSpan.TotalSeconds with two decimals in lblSearchInfo.
    ''' </summary>
    Dim startTime As DateTime = DateTime.Now
    Dim EndTime As DateTime = DateTime.Now
    Dim elapsedTicks As Long = 0
    Dim elapsedSpan As TimeSpan

    ''' <summary>
    ''' The three layouts switchPanels can apply: the normal forward form with its buttons, the
    ''' address list search, and a warning that keeps whichever search or forward panel was visible
    ''' before it.
    ''' </summary>
    Public Enum mySwitchPanelMode
        ShowDefault
        ShowGAL
        ShowWarning
    End Enum

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Response.Redirect with True ends the request, so nothing below runs when the forward
        ' panel is switched off or no item is being edited; the second check guards every later
        ' access to gSettings.Item.
        If ModParam.DisableForwardPanel = True Then
            Response.Redirect("OofAction3.aspx", True)
        End If
        If modBase.gSettings.Item Is Nothing Then
            Response.Redirect("Default.aspx", True)
        End If
        Log.Debug(String.Format("OofAction2 -> DisableForwardPanel: " & ModParam.DisableForwardPanel & " - " & modBase.gSettings.mySelected_user.OurDisplayName))
        tbUser.Enabled = False
        pnlHCS.Attributes.Add("style", "display:none;")
        ' Reaching this page marks the first wizard step as done.
        modBase.gSettings.Action1Done = True
        setLanguage()
        ' Controls are filled only on the first request; on posts their view state keeps the
        ' user's edits, which FillForm would otherwise overwrite.
        If Not Page.IsPostBack Then
            ' The Last button appears only when the cookie holds a delegate stored by an earlier
            ' Accept.
            btnLast.Visible = Not String.IsNullOrEmpty(getCookieValue(Request, modBase.Cookies.Cookie_Value, "userDelegate"))
            switchPanels(mySwitchPanelMode.ShowDefault)
            ' All three modes fill and initialise the form alike and differ only in the header
            ' text; any other ActionMode leaves the form unfilled.
            Select Case modBase.gSettings.ActionMode
                Case CloudSettings.myMode.EditData
                    FillForm()
                    InitForm()
                    ltActionHeader.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgEditAppointment)
                Case CloudSettings.myMode.NewData
                    FillForm()
                    InitForm()
                    ltActionHeader.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgCreateAppointment)
                Case CloudSettings.myMode.NewSerieData
                    FillForm()
                    InitForm()
                    ltActionHeader.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgCreateRecurringAppointment)
            End Select
            Dim info As String = String.Empty
            info = String.Format(clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.From0To1), modBase.gSettings.Item.From.ToShortDateString, modBase.gSettings.Item.To.ToShortDateString, modBase.gSettings.Item.Switchfrom)
            ' When the user returns to this step after it was completed and Item still has a
            ' forward address, the checkbox and its helper literal are restored so FillItem reads
            ' True on the next post.
            If modBase.gSettings.Action2Done AndAlso Not String.IsNullOrEmpty(modBase.gSettings.Item.Forward) Then
                cbForward.Checked = True
                ltcbForward.Text = cbForward.Checked.GetValueOrDefault.ToString
            End If
        End If
        ' This runs on every request, so the work-life-balance panel follows the global setting on
        ' posts too.
        pnlWLB.Visible = modBase.gSettings.GlobalSettings.WLBActive
    End Sub
    ''' <summary>
    ''' Applies the chosen layout and then saves the forward control and address list visibility in
    ''' Session. ShowWarning reads those saved values back, so a warning raised over the search
    ''' keeps the search visible, and btnWarningClick restores them when the warning closes. A
    ''' missing Session entry converts to False.
    ''' </summary>
    Private Sub switchPanels(ByVal panelMode As mySwitchPanelMode)
        Select Case panelMode
            Case mySwitchPanelMode.ShowDefault
                pnlMainButtons.Visible = True
                pnlWarning.Visible = False
                fwdUserControl.Visible = True
                pnlGlobalAdressList.Visible = False
            Case mySwitchPanelMode.ShowGAL
                pnlMainButtons.Visible = False
                fwdUserControl.Visible = False
                pnlGlobalAdressList.Visible = True
            Case mySwitchPanelMode.ShowWarning
                pnlWarning.Visible = True
                pnlMainButtons.Visible = False
                ' ShowGAL leaves pnlWarning as it was; ShowWarning takes the previous layout from
                ' Session, and the two writes below then store the same values again.
                pnlGlobalAdressList.Visible = CBool(Session("bVisible_pnlGlobalAdressList"))
                fwdUserControl.Visible = CBool(Session("bVisible_fwdUserControl"))
        End Select
        Session("bVisible_fwdUserControl") = fwdUserControl.Visible
        Session("bVisible_pnlGlobalAdressList") = pnlGlobalAdressList.Visible
    End Sub
    ''' <summary>
    ''' Applies the ModParam lock switches after preselection. The blocks run in order, so a later
    ''' switch wins: with both CheckInfoOnlyAndDisable and UnCheckInfoOnlyAndDisable set, info-only
    ''' ends unchecked, and UnCheckMessageToRecipientTooAndDisable overrides both earlier message
    ''' switches.
    ''' </summary>
    Private Sub switchControlsOnDisableParameters()
        If ModParam.CheckInfoOnlyAndDisable Then
            cbfwdInfoOnly.Checked = True
            cbfwdInfoOnly.Enabled = False
        End If
        If ModParam.UnCheckInfoOnlyAndDisable Then
            cbfwdInfoOnly.Checked = False
            cbfwdInfoOnly.Enabled = False
        End If

        If ModParam.PreselectMessageToRecipientTooAndDisable Then
            cbDeliverAndRedirect.Checked = True
            cbDeliverAndRedirect.Enabled = False
        End If

        ' This lock only applies while info-only is unchecked; with info-only checked,
        ' Page_LoadComplete disables the deliver checkbox anyway.
        If ModParam.CheckMessageToRecipientTooAndDisable Then
            If Not cbfwdInfoOnly.Checked.GetValueOrDefault Then
                cbDeliverAndRedirect.Checked = True
                cbDeliverAndRedirect.Enabled = False
            End If
        End If
        If ModParam.UnCheckMessageToRecipientTooAndDisable Then
            cbDeliverAndRedirect.Checked = False
            cbDeliverAndRedirect.Enabled = False
        End If
        ' The deletion notice shows only when DeleteForwardUser is set and info-only is off, e.g.
        ' DeleteForwardUser True with info-only False shows it, while info-only True hides it.
        If ModParam.DeleteForwardUser Then
            If cbfwdInfoOnly.Checked.GetValueOrDefault Then
                lblDeleteInfo.Visible = False
            Else
                lblDeleteInfo.Visible = True
            End If
        Else
            lblDeleteInfo.Visible = False
        End If
        If ModParam.DisableForwardPanel Then
            cbForward.Enabled = False
            fwdUserControl.Enabled = False
            btnSearch.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Preselects info-only for new entries only, and only on the first request before this step
    ''' was completed, so returning to the step or posting back never overrides the user's choice.
    ''' ForwardView1 decides whether the radio buttons or the checkbox get the preselection.
    ''' </summary>
    Private Sub switchControlsOnPreselectParameters()
        Dim isNew As Boolean = ((modBase.gSettings.ActionMode = CloudSettings.myMode.NewData) OrElse (modBase.gSettings.ActionMode = CloudSettings.myMode.NewSerieData))
        'Preselect Forward
        If Not IsPostBack AndAlso Not modBase.gSettings.Action2Done Then
            If isNew Then
                If ModParam.CheckInfoPreSelect AndAlso Not ModParam.ForwardView1 Then
                    cbfwdInfoOnly.Checked = True
                End If
                If ModParam.CheckInfoPreSelect AndAlso ModParam.ForwardView1 Then
                    rbInfoOnly.Checked = True
                    rbDeliverAndRedirect.Checked = False
                    rbRedirectOnly.Checked = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the final control states into text literals for the next post. In ForwardView1 mode
    ''' the values come from the radio buttons; rbRedirectOnly has no literal of its own and is
    ''' implied when both literals read False, the same mapping FillForm applies in reverse.
    ''' </summary>
    Private Sub setHelperLiterals()
        ltcbForward.Text = cbForward.Checked.GetValueOrDefault.ToString
        If ModParam.ForwardView1 Then
            ltcbfwdInfoOnly.Text = rbInfoOnly.Checked.ToString
            ltcbDeliverAndRedirect.Text = rbDeliverAndRedirect.Checked.ToString
        Else
            ltcbfwdInfoOnly.Text = cbfwdInfoOnly.Checked.ToString
            ltcbDeliverAndRedirect.Text = cbDeliverAndRedirect.Checked.ToString
        End If
    End Sub

    ''' <summary>
    ''' Shows either the required or the optional forward message, depending on
    ''' gSettings.ForwardRequired, and loads both texts in the user's language; the last two
    ''' assignments keep the messages tied to lblfwdRequired.
    ''' </summary>
    Sub InitForm()
        If modBase.gSettings.ForwardRequired Then
            lblfwdRequired.Visible = True
            msgForwardReqired.Visible = True
            msgForwardPossible.Visible = False
        Else
            lblfwdRequired.Visible = False
            msgForwardReqired.Visible = False
            msgForwardPossible.Visible = True
        End If
        msgForwardReqired.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgForwardReqired)
        msgForwardPossible.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgForwardPossible)
        msgForwardReqired.Visible = lblfwdRequired.Visible
        msgForwardPossible.Visible = Not lblfwdRequired.Visible
    End Sub

    Private Sub bnSearchOpen_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearchOpen.Click
        HandleOpenGAL()
    End Sub
    ''' <summary>
    ''' Opens the search layout with an empty search, which binds a single no-data row and disables
    ''' the grid until a real search runs. cbForward is unchecked because no recipient has been
    ''' chosen yet; btnAccept checks it again.
    ''' </summary>
    Private Sub HandleOpenGAL()
        DisplayGALUSers(0, String.Empty)
        switchPanels(mySwitchPanelMode.ShowGAL)
        tbSearchFor.Focus()
        cbForward.Checked = False
    End Sub

    ''' <summary>
    ''' Turns the row chosen in the grid into the forward recipient. The selected value is looked up
    ''' by sAMAccountName through UserFromAnyWhere. When no user is found, the raw selected value
    ''' goes into tbUser; otherwise the display name does and is remembered in the userDelegate
    ''' cookie. Nothing happens when no row was selected.
    ''' </summary>
    Private Sub btnAccept_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnAccept.Click
        'validate if user is already available
        Dim usr As OofUser = Nothing
        Dim filteredUserName As String = String.Empty
        If Not String.IsNullOrEmpty(modBase.gSettings.SelectedEMailin_GAL) Then
            usr = UserFromAnyWhere.Instance.GetUserBysAmAccountName(modBase.gSettings.SelectedEMailin_GAL)
            If usr Is Nothing Then
                ' not in our local known db add this user to distributionlist
                tbUser.Text = modBase.gSettings.SelectedEMailin_GAL
            Else
                ' already listed user in local db
                ' check id selected user is same as current user
                Try
                    filteredUserName = usr.OurDisplayName
                    ' Choosing yourself clears the field and leaves the warning layout shown,
                    ' returning before the panels switch back and before cbForward is checked.
                    If modBase.gSettings.mySelected_user.OurDisplayName = filteredUserName Then
                        tbUser.Text = String.Empty
                        ShowWarning(clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.CantSelectYourself))
                        Exit Sub
                    End If
                Catch ex As Exception
                    ShowWarning(ex.Message)
                End Try
                ' The cookie value is URL-encoded here and decoded again in bnLast_Click, so names
                ' with spaces or special characters survive the round trip.
                tbUser.Text = usr.OurDisplayName
                ' for convenience store last forwarded user in cookie
                setCookieValue(Request, Response, modBase.Cookies.Cookie_Value, "userDelegate", HttpUtility.UrlEncode(tbUser.Text))
            End If
            ' After a successful pick the normal layout returns with forwarding switched on.
            switchPanels(mySwitchPanelMode.ShowDefault)
            cbForward.Checked = True
        End If
    End Sub

    Private Sub btnCancelSelection_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancelSelection.Click
        ' nothing to be done
        switchPanels(mySwitchPanelMode.ShowDefault)
    End Sub

    ''' <summary>
    ''' Switches to the warning layout first, so the current panels are saved to Session, and then
    ''' sets the message.
    ''' </summary>
    Private Sub ShowWarning(ByVal sText As String)
        switchPanels(mySwitchPanelMode.ShowWarning)
        lblWarning.Text = sText
    End Sub

    ''' <summary>
    ''' Runs after all change and click handlers of the request. Preselection comes first so the
    ''' lock parameters can override it, and setHelperLiterals then captures the settled states for
    ''' the next post.
    ''' </summary>
    Private Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        switchControlsOnPreselectParameters()
        switchControlsOnDisableParameters()
        setHelperLiterals()
        ' At most one option panel is visible: pnlViewNormal for the checkbox layout, pnlView1 for
        ' the radio layout, and neither while cbForward is unchecked.
        pnlViewNormal.Visible = ((Not ModParam.ForwardView1) AndAlso (cbForward.Checked.GetValueOrDefault))
        pnlView1.Visible = If(ModParam.ForwardView1, cbForward.Checked, False)
        ' Info-only rules out delivering to the recipient too, so the deliver checkbox is locked;
        ' otherwise it is enabled again unless one of the three message parameters holds it fixed.
        If cbfwdInfoOnly.Checked Then
            cbDeliverAndRedirect.Enabled = False
        Else
            ' normall the checkbox will be checked enable it again, unless a parameter locks it
            cbDeliverAndRedirect.Enabled = Not (ModParam.PreselectMessageToRecipientTooAndDisable OrElse ModParam.CheckMessageToRecipientTooAndDisable OrElse ModParam.UnCheckMessageToRecipientTooAndDisable)
        End If
    End Sub
    Private Sub Page_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreInit
    End Sub
    ''' <summary>
    ''' Handles Save, Previous and Cancel by comparing the sender. btnCancel.Click is also handled
    ''' by btnCancelSelect_Click, which sets the same flag and redirects to the same page.
    ''' </summary>
    Public Sub btnNewEditDelete_click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click, btnPrevious.Click, btnCancel.Click
        If sender.Equals(btnSave) Then
            ' Edit mode stores the form and moves on without the required-forward and self checks;
            ' the new modes fall through to those checks, and any other mode does nothing.
            Select Case modBase.gSettings.ActionMode
                Case CloudSettings.myMode.EditData
                    FillItem()
                    Response.Redirect("OofAction3.aspx", True)
                    Exit Sub
                Case CloudSettings.myMode.NewData, CloudSettings.myMode.NewSerieData
                Case Else
                    Exit Sub
            End Select
            ' The item is updated before validation, so Item already holds the form values even
            ' when a warning keeps the user on this page.
            FillItem()
            ' When a forward is required, saving needs both a checked box and a non-empty
            ' recipient; each failure shows a warning and stays here.
            If modBase.gSettings.ForwardRequired Then
                If Not cbForward.Checked.GetValueOrDefault Then
                    ShowWarning(clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.Forwarduserrequired))
                    Exit Sub ' means do not leave current form
                Else
                    If String.IsNullOrEmpty(tbUser.Text) Then
                        Log.Debug("MBox btOk_Click DateEditorForm 1")
                        ShowWarning(clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.PleaseSelectUser))
                        tbSearchFor.Focus()
                        Exit Sub ' means do not leave current form
                    End If
                End If
            End If
            Try
                Dim selectedUser As String = tbUser.Text
                Log.Debug(String.Format("OofAction2 -> btnNewEditDelete_click Check for same user: selusrname = {0}, OurDisplayName = {1}", selectedUser, modBase.gSettings.mySelected_user.OurDisplayName))
                ' Forwarding to yourself is refused by comparing display names; an empty own
                ' display name skips this check.
                If Not String.IsNullOrEmpty(modBase.gSettings.mySelected_user.OurDisplayName) AndAlso modBase.gSettings.mySelected_user.OurDisplayName = selectedUser Then
                    ShowWarning(clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.CantSelectYourself))
                    Exit Sub ' means do not leave current form
                End If
            Catch ex As Exception
                Log.Error("= New MessageSearchForm")
            End Try
            Response.Redirect("OofAction3.aspx", True)
        ElseIf sender.Equals(btnPrevious) Then
            ' Previous goes back to the series step for recurring entries and to the single-entry
            ' step otherwise.
            If modBase.gSettings.ActionMode = CloudSettings.myMode.NewSerieData Then
                Response.Redirect("OofActionSerie.aspx", True)
            Else
                Response.Redirect("OofAction.aspx", True)
            End If
        ElseIf sender.Equals(btnCancel) Then
            modBase.gSettings.userCancelledAction = True
            Response.Redirect("Default.aspx", True)
        End If
    End Sub

    ''' <summary>
    ''' Loads the forward settings of gSettings.Item into the controls. In ForwardView1 mode the two
    ''' flags map onto three radio buttons: neither flag gives redirect only, ToMeToo gives deliver
    ''' and redirect, and ForwardInfoOnly wins because it is checked last, e.g. both True selects
    ''' info-only.
    ''' </summary>
    Private Sub FillForm()
        With modBase.gSettings.Item
            tbUser.Text = .Forward
            If Not String.IsNullOrEmpty(.Forward) Then
                cbForward.Checked = True
            End If
            If ModParam.ForwardView1 Then
                rbRedirectOnly.Checked = True
                rbDeliverAndRedirect.Checked = False
                rbInfoOnly.Checked = False
                If .ToMeToo = True Then
                    rbRedirectOnly.Checked = False
                    rbDeliverAndRedirect.Checked = True
                    rbInfoOnly.Checked = False
                End If
                If .ForwardInfoOnly = True Then
                    rbRedirectOnly.Checked = False
                    rbDeliverAndRedirect.Checked = False
                    rbInfoOnly.Checked = True
                End If
            Else
                cbDeliverAndRedirect.Checked = .ToMeToo
                cbfwdInfoOnly.Checked = .ForwardInfoOnly
            End If
        End With

        Log.Debug(String.Format("OofAction2 -> Fillform DisableForwardPanel: " & ModParam.DisableForwardPanel & " - " & modBase.gSettings.mySelected_user.OurDisplayName))
        ' Visibility ends up following bnViewShowFwdPnl because it is assigned last, while
        ' DisableForwardPanel still controls Enabled.
        fwdUserControl.Visible = Not ModParam.DisableForwardPanel
        fwdUserControl.Enabled = Not ModParam.DisableForwardPanel
        fwdUserControl.Visible = ModParam.bnViewShowFwdPnl
        Log.Debug(String.Format("OofAction2 -> Fillform bnViewShowFwdPnl: " & ModParam.bnViewShowFwdPnl & " - " & modBase.gSettings.mySelected_user.OurDisplayName))
        ' An item that already has a ChangeKey disables the Save button.
        If Not String.IsNullOrEmpty(modBase.gSettings.Item.ChangeKey) Then
            btnSave.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Writes the form back to gSettings.Item. The flags come from the helper literals rather than
    ''' the controls; click handlers run before LoadComplete, so the literals hold what
    ''' setHelperLiterals wrote for the previous render. Each literal must hold True or False text,
    ''' because CBool of any other string throws.
    ''' </summary>
    Sub FillItem()
        With modBase.gSettings.Item
            .Forward = tbUser.Text
            ' The selected user's AltRecipient takes the recipient only while forwarding is on and
            ' is cleared otherwise, whereas Item.Forward always takes the text box.
            If CBool(ltcbForward.Text) Then
                modBase.gSettings.mySelected_user.AltRecipient = tbUser.Text
            Else
                modBase.gSettings.mySelected_user.AltRecipient = String.Empty
            End If
            .ToMeToo = CBool(ltcbDeliverAndRedirect.Text)
            .ForwardInfoOnly = CBool(ltcbfwdInfoOnly.Text)
            ' Only this exact category text gets 0 or 1: 0 without and 1 with a forward address.
            ' Every other category gets 5.
            If .Category = "Abwesend/Out-Of-Office" Then
                If String.IsNullOrEmpty(.Forward) Then
                    .CategoryID = 0
                Else
                    .CategoryID = 1
                End If
            Else
                .CategoryID = 5 ' orange
            End If
        End With

    End Sub

    ''' <summary>
    ''' Kept in Session so the search table survives posts; gvForwardUser_PreRender rebinds the grid
    ''' from it on each render. It is Nothing when a search found no rows.
    ''' </summary>
    Public Property SearchResult() As Object
        Get
            Return Session("SearchResult")
        End Get
        Set(ByVal value As Object)
            Session("SearchResult") = value
        End Set
    End Property
    ''' <summary>
    ''' Searches need at least two characters, and shorter input shows the hint from lblInfo as a
    ''' warning. The numMaxResults text must convert to an Integer; otherwise the cast throws and
    ''' its message is shown as a warning.
    ''' </summary>
    Protected Sub SelectUser(sender As Object, e As EventArgs) Handles btnSearch.Click
        Try
            If tbSearchFor.Text.Length < 2 Then
                switchPanels(mySwitchPanelMode.ShowWarning)
                ShowWarning(lblInfo.Text)
            Else
                DisplayGALUSers(CType(numMaxResults.Text, Integer), tbSearchFor.Text)
            End If
        Catch ex As Exception
            ShowWarning(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the address list grid. An empty search text skips the web service and yields no
    ''' results. A non-empty one calls GetGALUsers, creating the web service client once and keeping
    ''' it in gSettings; a failed call is logged and treated as no results.
    ''' </summary>
    Private Sub DisplayGALUSers(ByVal maxValues As Integer, ByVal Searchfor As String)
        SearchResult = Nothing
        Try
            gvForwardUser.Enabled = True
            Dim resArr As List(Of String())
            resArr = Nothing
            If Not String.IsNullOrEmpty(Searchfor) Then
                If modBase.gSettings.UserLanguage Is Nothing Then
                    modBase.gSettings.UserLanguage = "de"
                End If
                Dim retMessage As String = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearchRunning)
                btnSearch.Enabled = False
                startTime = DateTime.Now
                If modBase.gSettings.cWS Is Nothing Then
                    modBase.gSettings.cWS = New clsWebService(modBase.gSettings.GlobalSettings, False)
                End If
                Try
                    resArr = modBase.gSettings.cWS.GetGALUsers(maxValues, Searchfor)
                Catch ex As Exception
                    Log.Warn("DisplayGALUSers GetGALUsers: " & ex.Message)
                End Try
            End If

            Dim dtForward As New DataTable
            dtForward.Columns.AddRange(New DataColumn() {New DataColumn("Name"), New DataColumn("email_Adress"),
                                                         New DataColumn("Position"), New DataColumn("Business_telephone"),
                                                         New DataColumn("Office"), New DataColumn("Department"),
                                                         New DataColumn("Company"), New DataColumn("Alias")})
            ' Only the first two entries of each result fill the row, under Name and email_Adress;
            ' the other six columns stay empty, so every result array needs at least two elements.
            If resArr IsNot Nothing Then
                For i As Integer = 0 To resArr.Count - 1
                    dtForward.Rows.Add(resArr(i)(0), resArr(i)(1))
                Next
            End If
            EndTime = DateTime.Now
            ' Subtract the start time from the end time.
            elapsedTicks = EndTime.Ticks - startTime.Ticks

            ' Get the TimeSpan object corresponding to the number of elapsed ticks.
            elapsedSpan = New TimeSpan(elapsedTicks)

            ' Only a non-empty table is stored in SearchResult; the placeholder table below is
            ' bound directly and left out of Session.
            If dtForward.Rows.Count > 0 Then
                SearchResult = dtForward
                gvForwardUser.DataSource = dtForward
                gvForwardUser.DataBind()
                lblSearchInfo.Text = dtForward.Rows.Count & " " & clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sResult) & " (" & String.Format("{0:F}", elapsedSpan.TotalSeconds) & " " & clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSeconds) & ")"
            Else
                ' With no results, one placeholder row carries the no-data text and the grid is
                ' disabled. The count shown is Rows.Count - 1, so the single placeholder row is
                ' reported as 0 results, and btnAccept is disabled since there is nothing to pick.
                Dim Name As String = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgNoDataFound)
                Dim email_Adress As String = String.Empty
                Dim Position As String = String.Empty
                Dim Business_telephone As String = String.Empty
                Dim Office As String = String.Empty
                Dim Department As String = String.Empty
                Dim Company As String = String.Empty
                Dim Alias1 As String = String.Empty
                dtForward.Rows.Add(Name, email_Adress, Position, Business_telephone, Office, Department, Company, Alias1)
                gvForwardUser.DataSource = dtForward
                gvForwardUser.DataBind()
                gvForwardUser.Enabled = False
                lblSearchInfo.Text = dtForward.Rows.Count - 1 & " " & clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sResult) & " (" & String.Format("{0:F}", elapsedSpan.TotalSeconds) & " " & clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSeconds) & ")"
                btnAccept.Enabled = False
            End If
            btnSearch.Enabled = True
        Catch ex As Exception
            ShowWarning(clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearchDeputyNotPossible) + Environment.NewLine + clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sContactServiceDesk))
            gvForwardUser.Enabled = True
            btnSearch.Enabled = True
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Closes the warning and brings back the layout saved by switchPanels; the main buttons show
    ''' only while the search panel is hidden.
    ''' </summary>
    Public Sub btnWarningClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        pnlWarning.Visible = False
        pnlGlobalAdressList.Visible = CBool(Session("bVisible_pnlGlobalAdressList"))
        fwdUserControl.Visible = CBool(Session("bVisible_fwdUserControl"))
        pnlMainButtons.Visible = Not pnlGlobalAdressList.Visible
    End Sub
    Protected Sub btnCancelSelect_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        modBase.gSettings.userCancelledAction = True
        Response.Redirect("Default.aspx", True)
    End Sub

    ''' <summary>
    ''' Stores the grid's selected value for btnAccept. PreRender matches this value against the
    ''' email_Adress column, so the selection is highlighted again only when the grid's key yields
    ''' that address.
    ''' </summary>
    Protected Sub gvForwardUser_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gvForwardUser.SelectedIndexChanged
        modBase.gSettings.SelectedEMailin_GAL = CStr(gvForwardUser.SelectedValue)
    End Sub

    ''' <summary>
    ''' Rebinds the grid from Session on every render and reselects the row whose address matches
    ''' the stored selection; Accept is enabled only when such a row exists. With no stored result
    ''' and a disabled grid, the placeholder row bound by DisplayGALUSers is kept and Accept stays
    ''' disabled.
    ''' </summary>
    Protected Sub gvForwardUser_PreRender(sender As Object, e As EventArgs) Handles gvForwardUser.PreRender
        btnAccept.Enabled = False
        If SearchResult Is Nothing AndAlso Not gvForwardUser.Enabled Then Exit Sub
        gvForwardUser.DataSource = SearchResult
        gvForwardUser.DataBind()
        Dim gdi As GridDataItem
        For Each gdi In gvForwardUser.Items
            If gdi.DataItem("email_Adress") = modBase.gSettings.SelectedEMailin_GAL Then
                gdi.Selected = True
                btnAccept.Enabled = True
            End If
        Next

    End Sub
    ''' <summary>
    ''' When the box is locked, any change is undone from the literal of the previous render.
    ''' Otherwise, checking it with no recipient opens the search, which leaves it unchecked until
    ''' Accept; unchecking it while a recipient is set clears that recipient.
    ''' </summary>
    Protected Sub cbForward_CheckedChanged(sender As Object, e As EventArgs) Handles cbForward.CheckedChanged
        If cbForward.Enabled = False Then
            cbForward.Checked = CBool(ltcbForward.Text)
        Else
            If String.IsNullOrEmpty(tbUser.Text) Then
                HandleOpenGAL()
            End If
            If String.IsNullOrEmpty(tbUser.Text) Then
                cbForward.Checked = False
            End If
            If Not cbForward.Checked.GetValueOrDefault AndAlso Not String.IsNullOrEmpty(tbUser.Text) Then
                tbUser.Text = String.Empty
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reuses the delegate stored in the cookie by btnAccept, decoding the URL-encoded value, and
    ''' turns forwarding on.
    ''' </summary>
    Private Sub bnLast_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLast.Click
        Dim formerUserName As String = HttpUtility.UrlDecode(getCookieValue(Request, modBase.Cookies.Cookie_Value, "userDelegate"))
        tbUser.Text = formerUserName
        cbForward.Checked = True
    End Sub
    ''' <summary>
    ''' Sets every caption on each request. The English INI overrides apply first; for a language
    ''' starting with de the German overrides then replace them, and any other language keeps the
    ''' English texts. UserLanguage must not be Nothing here, because ToLower is called on it.
    ''' </summary>
    Protected Sub setLanguage()
        cbWLBActive.Text = "Work-Life-Balance (Deliver eMails after return)"
        cbWLBAllowPrivate.Text = "Allow Private"
        RadWizardStep1.Title = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sStep1)
        RadWizardStep2.Title = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sStep2)
        RadWizardStep3.Title = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sStep3)
        CType(btnClose.FindControl("lblClose"), Literal).Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sClose)
        CType(btnCancel.FindControl("lblCancel"), Literal).Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCancel)
        CType(btnSave.FindControl("lblSave"), Literal).Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sNext)
        CType(btnPrevious.FindControl("lblPrevious"), Literal).Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sPrevious)
        CType(btnCancelSelection.FindControl("lblCancelSelection"), Literal).Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCancel)
        CType(btnAccept.FindControl("lblAccept"), Literal).Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sApply)
        lblInputRequired.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAsterixInputrequired)
        lblSelectUser.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSelectDelegate)
        lblDeleteInfo.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sEMailsAreDeleted)
        cbDeliverAndRedirect.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDeliverAndRedirect)
        cbForward.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sForward)
        cbfwdInfoOnly.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sInfoOnlyNoForward)
        lblfwdRequired.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAsterix)
        rbInfoOnly.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sInfoOnlyNoForward)
        rbDeliverAndRedirect.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDeliverAndRedirect)
        rbRedirectOnly.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDeliverToFwdAdessOnly)
        CType(btnLast.FindControl("lblLast"), Literal).Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sLast)
        ' GAL Area
        lblSelectBeforeApply.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgSelectBeforeApply)
        lblMe.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSelectFromGlobalAdressList)
        lblInfo.Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearchMin2Chars)

        tbSearchFor.Label = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearchlbl)
        numMaxResults.Label = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sMaxresults)
        CType(btnSearchOpen.FindControl("lblSearchOpen"), Literal).Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearch)
        CType(btnSearch.FindControl("lblSearch"), Literal).Text = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sStartSearch)

        ' The eight header indexes are set in the same order as the eight columns added to the
        ' table in DisplayGALUSers.
        gvForwardUser.Columns(0).HeaderText = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sName)
        gvForwardUser.Columns(1).HeaderText = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sEMail)
        gvForwardUser.Columns(2).HeaderText = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sPosition)
        gvForwardUser.Columns(3).HeaderText = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sTelephone)
        gvForwardUser.Columns(4).HeaderText = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sOffice)
        gvForwardUser.Columns(5).HeaderText = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDepartment)
        gvForwardUser.Columns(6).HeaderText = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCompany)
        gvForwardUser.Columns(7).HeaderText = clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAlias)

        If Not String.IsNullOrEmpty(mySettingsOof.INI_ForwardTo_EN) Then
            cbForward.Text = mySettingsOof.INI_ForwardTo_EN
        End If
        If Not String.IsNullOrEmpty(mySettingsOof.INI_cbDeliverAndRedirect_EN) Then
            cbDeliverAndRedirect.Text = mySettingsOof.INI_cbDeliverAndRedirect_EN
        End If
        If Not String.IsNullOrEmpty(mySettingsOof.INI_cbfwdInfoOnly_EN) Then
            cbfwdInfoOnly.Text = mySettingsOof.INI_cbfwdInfoOnly_EN
        End If

        'globalAddressbook
        tbSearchFor.Attributes.Add("PlaceHolder", "Enter search value")
        'Handle different languages
        If Not modBase.gSettings.UserLanguage.ToLower.StartsWith("en") Then
            If modBase.gSettings.UserLanguage.ToLower.StartsWith("de") Then
                cbWLBActive.Text = "Work-Life-Balance (E-Mail erst nach Rückkehr zustellen)"
                cbWLBAllowPrivate.Text = "Private erlauben"
                If Not String.IsNullOrEmpty(mySettingsOof.INI_ForwardTo_DE) Then
                    cbForward.Text = mySettingsOof.INI_ForwardTo_DE
                End If
                If Not String.IsNullOrEmpty(mySettingsOof.INI_cbDeliverAndRedirect_DE) Then
                    cbDeliverAndRedirect.Text = mySettingsOof.INI_cbDeliverAndRedirect_DE
                End If
                If Not String.IsNullOrEmpty(mySettingsOof.INI_cbfwdInfoOnly_DE) Then
                    cbfwdInfoOnly.Text = mySettingsOof.INI_cbfwdInfoOnly_DE
                End If
                tbSearchFor.Attributes.Add("PlaceHolder", "Suche nach, hier eingeben")
            Else
                ' default handling is EN
            End If
        End If
    End Sub

    Private Sub bnWLBView_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bnWLBView.Click
        Response.Redirect("OofWLB.aspx", True)
    End Sub

    ''' <summary>
    ''' Turning WLB on computes the start and delivery times from the item and shows them. Turning
    ''' it off only clears the flag and the label, leaving the computed times on the item.
    ''' </summary>
    Private Sub cbWLBActive_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cbWLBActive.Click
        If cbWLBActive.Checked Then
            modBase.gSettings.Item = CalculateWLB(modBase.gSettings.Item)
            modBase.gSettings.Item.WLBActive = True
            lblWLBState.Text = "Start: " & modBase.gSettings.Item.WLBStart & " - Deliver: " & modBase.gSettings.Item.WLBDeliver
        Else
            modBase.gSettings.Item.WLBActive = False
            lblWLBState.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' The start is the item's Switchfrom, and any failure reading it is ignored. Delivery is the
    ''' To date, moved to the last second of that day for out-of-office items, e.g. a To of midnight
    ''' becomes 23:59:59 on the same day. The values are read from gSettings.Item, which is also the
    ''' item cbWLBActive_Click passes in.
    ''' </summary>
    Private Function CalculateWLB(ByVal item As UserPropertiesInfo) As UserPropertiesInfo
        Dim res As UserPropertiesInfo = item
        Try
            res.WLBStart = modBase.gSettings.Item.Switchfrom
        Catch ex As Exception
        End Try

        If modBase.gSettings.Item.OutOfOffice Then
            res.WLBDeliver = modBase.gSettings.Item.To.AddHours(23).AddMinutes(59).AddSeconds(59)
        Else
            res.WLBDeliver = modBase.gSettings.Item.To
        End If
        Return res
    End Function

    ''' <summary>
    ''' Copies the allow-private choice straight onto the item on each click.
    ''' </summary>
    Private Sub cbWLBAllowPrivate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cbWLBAllowPrivate.Click
        modBase.gSettings.Item.WlbAllowPrivate = cbWLBAllowPrivate.Checked
    End Sub
End Class
