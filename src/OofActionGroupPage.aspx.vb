' Runs the forwarding step of an out-of-office wizard. It shows whether mail should be forwarded
' and to whom, lets the user search a global address list for a forward target, and writes the
' choice into gSettings.Item before moving on. Page_Load fills the form from gSettings.Item on the
' first request. The search and accept buttons then drive DisplayGALUSers, the grid's selection
' handler and btnAccept_ServerClick, which put the picked name into tbUser. switchPanels sets the
' panel layout and mirrors two visibilities into session so a warning can restore them; search
' results also live in session and are rebound to the grid on every PreRender.
Imports System.Web
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Public Class OofActionGroupPage
    Inherits BasePage
    ''' <summary>
    ''' Named NLog logger; the debug lines trace the forward-panel settings and the self-selection
    ''' check.
    ''' </summary>
    Private Log As NLog.Logger = NLog.LogManager.GetLogger("OofActionGroupPage")

    ''' <summary>
    ''' Search timing fields. DisplayGALUSers resets startTime only when a search string is given,
    ''' so for an empty search the elapsed time runs from when this page object was created; ASP.NET
    ''' builds a new page object per request.
    ''' </summary>
    Private startTime As DateTime = DateTime.Now
    Private EndTime As DateTime = DateTime.Now
    Private elapsedTicks As Long = 0
    Private elapsedSpan As TimeSpan

    ''' <summary>
    ''' Layouts applied by switchPanels: the main form, the address-list search, or a warning over
    ''' whichever of those two was showing.
    ''' </summary>
    Public Enum mySwitchPanelMode
        ShowDefault
        ShowGAL
        ShowWarning
    End Enum

    ''' <summary>
    ''' Every request first needs gSettings.Item; without it the user is sent to Default.aspx, and
    ''' because Redirect is called with endResponse True the rest of the page does not run.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If (gSettings.Item Is Nothing) Then
            Response.Redirect("Default.aspx", True)
        End If

        Log.Debug(String.Format("OofAction2 -> DisableForwardPanel: " & ModParam.DisableForwardPanel & " - " & gSettings.mySelected_user.OurDisplayName))

        ' tbUser cannot be typed into; it is filled only from gSettings.Item or from the
        ' address-list selection. Labels are localised on every request before any handler reads
        ' texts such as lblInfo.
        tbUser.Enabled = False
        gSettings.Action1Done = True
        setLanguage()

        ' On postbacks the controls keep their view state; only the first request resets the
        ' panels and loads the stored item.
        If IsPostBack Then

        Else
            switchPanels(mySwitchPanelMode.ShowDefault)

            ' The header depends on whether an existing entry is edited or a single or recurring
            ' one is created; any other mode leaves the form unfilled.
            Select Case gSettings.ActionMode
                Case CloudSettings.myMode.EditData
                    FillForm()
                    ltActionHeader.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgEditAppointment)
                Case CloudSettings.myMode.NewData
                    FillForm()
                    ltActionHeader.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgCreateAppointment)
                Case CloudSettings.myMode.NewSerieData
                    FillForm()
                    ltActionHeader.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgCreateRecurringAppointment)
            End Select
            Dim action As String = String.Empty
            Dim motionFrom As String = String.Format(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.From0To1), gSettings.Item.From.ToShortDateString, gSettings.Item.To.ToShortDateString, gSettings.Item.Switchfrom)

            ' When the following wizard step was already done and a forward address is stored, the
            ' box is ticked again on returning to this page.
            If (gSettings.Action2Done AndAlso Not String.IsNullOrEmpty(gSettings.Item.Forward)) Then
                cbForward.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' After each mode, the forward-control and address-list visibility is written to session so
    ''' warning mode and btnWarningClick can restore the layout that was on screen. CType of a
    ''' missing session entry yields False, so before any mode has been stored both stay hidden
    ''' under a warning.
    ''' </summary>
    Private Sub switchPanels(panelMode As mySwitchPanelMode)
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
            ' Warning mode hides only the main buttons and keeps the two content areas as the last
            ' switch recorded them.
            Case mySwitchPanelMode.ShowWarning
                pnlWarning.Visible = True
                pnlMainButtons.Visible = False
                pnlGlobalAdressList.Visible = CType(Session("bVisible_pnlGlobalAdressList"), Boolean)
                fwdUserControl.Visible = CType(Session("bVisible_fwdUserControl"), Boolean)
        End Select
        Session("bVisible_fwdUserControl") = fwdUserControl.Visible
        Session("bVisible_pnlGlobalAdressList") = pnlGlobalAdressList.Visible
    End Sub

    Private Sub bnSearchOpen_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearchOpen.Click
        HandleOpenGAL()
    End Sub

    ''' <summary>
    ''' An empty search string fetches nothing from the web service, so the grid opens with just the
    ''' no-data row; the forward box stays unticked until a user is accepted.
    ''' </summary>
    Private Sub HandleOpenGAL()
        DisplayGALUSers(0, String.Empty)
        switchPanels(mySwitchPanelMode.ShowGAL)
        tbSearchFor.Focus()
        cbForward.Checked = False
    End Sub

    ''' <summary>
    ''' Acts only once a grid row has been selected. The stored value is looked up as an account
    ''' name; if no user is found the raw value goes into tbUser, otherwise the display name is
    ''' compared with gSettings.mySelected_user to stop forwarding to oneself.
    ''' </summary>
    Private Sub btnAccept_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAccept.Click
        Dim selUser As OofUser = Nothing
        Dim selectedUserAccount As String
        If Not String.IsNullOrEmpty(gSettings.SelectedEMailin_GAL) Then
            selUser = UserFromAnyWhere.Instance().GetUserBysAmAccountName(gSettings.SelectedEMailin_GAL)
            If (selUser Is Nothing) Then
                tbUser.Text = gSettings.SelectedEMailin_GAL
            Else
                Try
                    selectedUserAccount = selUser.OurDisplayName
                    If (gSettings.mySelected_user.OurDisplayName = selectedUserAccount) Then
                        tbUser.Text = String.Empty
                        ShowWarning(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.CantSelectYourself))
                        Return
                    End If
                Catch ex As Exception
                    ShowWarning(ex.Message)
                End Try
                tbUser.Text = selUser.OurDisplayName
                ' The chosen display name is kept URL-encoded in the userDelegate cookie.
                setCookieValue(Request, Response, Cookies.Cookie_Value, "userDelegate", HttpUtility.UrlEncode(tbUser.Text))
            End If
            ' Both branches return to the main form with forward ticked; the default layout also
            ' hides the warning panel.
            switchPanels(mySwitchPanelMode.ShowDefault)
            cbForward.Checked = True
        End If
    End Sub

    Private Sub btnCancelSelection_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelSelection.Click
        switchPanels(mySwitchPanelMode.ShowDefault)
    End Sub

    Private Sub ShowWarning(sText As String)
        switchPanels(mySwitchPanelMode.ShowWarning)
        lblWarning.Text = sText
    End Sub

    Sub btnNewEditDelete_click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click, btnPrevious.Click, btnCancel.Click
        If (sender.Equals(btnSave)) Then
            Select Case gSettings.ActionMode
                Case CloudSettings.myMode.NewData, CloudSettings.myMode.NewSerieData
                    ' For new entries the form is copied into gSettings.Item before validation, so
                    ' the item already holds the forward value even when a warning stops the
                    ' redirect.
                    FillItem()

                    ' When forwarding is required, both a ticked box and a non-empty tbUser are
                    ' needed; an unset nullable Checked counts as unticked.
                    If (gSettings.ForwardRequired) Then
                        If cbForward.Checked.GetValueOrDefault() = False Then
                            ShowWarning(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.Forwarduserrequired))
                            Return
                        Else
                            If String.IsNullOrEmpty(tbUser.Text) Then
                                Log.Debug("MBox btOk_Click DateEditorForm 1")
                                ShowWarning(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.PleaseSelectUser))
                                tbSearchFor.Focus()
                                Return
                            End If
                        End If
                    End If

                    ' The self-forward check runs again at save time, which also covers a tbUser
                    ' value loaded by FillForm or set from an unmatched address-list value; it is
                    ' skipped when the edited user's display name is empty.
                    Try
                        Dim senddUser As String = tbUser.Text
                        Log.Debug($"OofAction2 -> btnNewEditDelete_click Check for same user: selusrname = {senddUser}, OurDisplayName = {gSettings.mySelected_user.OurDisplayName}")
                        If Not String.IsNullOrEmpty(gSettings.mySelected_user.OurDisplayName) Then
                            If gSettings.mySelected_user.OurDisplayName = senddUser Then
                                ShowWarning(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.CantSelectYourself))
                                Return
                            End If
                        End If
                    Catch ex As Exception
                        Log.Error("= New MessageSearchForm")
                    End Try

                    Response.Redirect("OofAction3.aspx", True)

                ' Editing an existing entry skips the forward validation and goes straight to the
                ' next step.
                Case CloudSettings.myMode.EditData
                    FillItem()

                    Response.Redirect("OofAction3.aspx", True)
            End Select

        ElseIf (sender.Equals(btnPrevious)) Then
            ' Previous returns to the recurring-series page for new series and to the single-entry
            ' page for every other mode.
            If (gSettings.ActionMode = CloudSettings.myMode.NewSerieData) Then
                Response.Redirect("OofActionSerie.aspx", True)
            Else
                Response.Redirect("OofAction.aspx", True)
            End If

        ElseIf (sender.Equals(btnCancel)) Then
            gSettings.userCancelledAction = True
            Response.Redirect("Default.aspx", True)

        End If
    End Sub
    Private Sub FillForm()
        Dim myUser As UserPropertiesInfo = gSettings.Item
        tbUser.Text = myUser.Forward

        If Not String.IsNullOrEmpty(myUser.Forward) Then
            cbForward.Checked = True
        End If
        myUser = Nothing
        Log.Debug(String.Format("OofAction2 -> Fillform DisableForwardPanel: " & ModParam.DisableForwardPanel & " - " & gSettings.mySelected_user.OurDisplayName))
        ' Visible is assigned twice, and the later value from bnViewShowFwdPnl decides it;
        ' DisableForwardPanel only decides whether the control is enabled.
        Me.fwdUserControl.Visible = Not ModParam.DisableForwardPanel
        Me.fwdUserControl.Enabled = Not ModParam.DisableForwardPanel

        Me.fwdUserControl.Visible = ModParam.bnViewShowFwdPnl
        Log.Debug(String.Format("OofAction2 -> Fillform bnViewShowFwdPnl: " & ModParam.bnViewShowFwdPnl & " - " & gSettings.mySelected_user.OurDisplayName))


        ' An item with a non-empty ChangeKey leaves Save disabled.
        If Not String.IsNullOrEmpty(gSettings.Item.ChangeKey) Then
            btnSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Writes tbUser back as the forward target and derives CategoryID from it. For the category
    ''' "Abwesend/Out-Of-Office", an empty forward gives 0 and any name gives 1; every other
    ''' category gives 5.
    ''' </summary>
    Public Sub FillItem()
        Dim myUser As UserPropertiesInfo = gSettings.Item
        myUser.Forward = Me.tbUser.Text

        If myUser.Category = "Abwesend/Out-Of-Office" Then
            If (String.IsNullOrEmpty(myUser.Forward)) Then
                myUser.CategoryID = 0
            Else
                myUser.CategoryID = 1
            End If
        Else
            myUser.CategoryID = 5
        End If
        myUser = Nothing
    End Sub

    ''' <summary>
    ''' Search results as a DataTable kept in session, so the grid can be rebound on postbacks
    ''' without a new search; DisplayGALUSers clears it first and stores it again only when real
    ''' rows were found.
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
    ''' A search string shorter than two characters shows the minimum-length text from lblInfo
    ''' instead. numMaxResults.Text goes through CType, so a value that is not a whole number throws
    ''' and its message appears as a warning.
    ''' </summary>
    Protected Sub SelectUser(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearch.Click
        Try
            If tbSearchFor.Text.Length < 2 Then
                switchPanels(mySwitchPanelMode.ShowWarning)
                ShowWarning(lblInfo.Text)
                Return
            End If
            DisplayGALUSers(CType(numMaxResults.Text, Integer), tbSearchFor.Text)
        Catch ex As Exception
            ShowWarning(ex.Message)
        End Try
    End Sub

    Private Sub DisplayGALUSers(maxValues As Integer, Searchfor As String)
        SearchResult = Nothing
        Dim resultGAL As List(Of String())
        Dim sSearchFor As String
        Dim dataTable As System.Data.DataTable
        Dim createTBL As Boolean = True
        Try
            gvForwardUser.Enabled = True
            resultGAL = Nothing
            ' Read Global Address List
            If Not String.IsNullOrEmpty(Searchfor) Then
                ' A missing language defaults to "de" before localised strings are looked up.
                If (gSettings.UserLanguage Is Nothing) Then gSettings.UserLanguage = "de"
                sSearchFor = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearchRunning)
                btnSearch.Enabled = False
                startTime = System.DateTime.Now

                ' The web service client is created once and cached in gSettings for later
                ' searches.
                If (gSettings.cWS Is Nothing) Then gSettings.cWS = New clsWebService(gSettings.GlobalSettings, False)
                ' A failed lookup is swallowed here, leaving resultGAL as Nothing, which then
                ' shows as no data rather than as the service-desk warning.
                Try
                    resultGAL = gSettings.cWS.GetGALUsers(maxValues, Searchfor)
                Catch ex As Exception
                End Try
            End If
            dataTable = New System.Data.DataTable()
            ' Bound 7 gives eight columns, matching the eight grid columns labelled in
            ' setLanguage.
            dataTable.Columns.AddRange(New System.Data.DataColumn(7) {New System.Data.DataColumn("Name"),
                                       New System.Data.DataColumn("email_Adress"),
                                       New System.Data.DataColumn("Position"),
                                       New System.Data.DataColumn("Business_telephone"),
                                       New System.Data.DataColumn("Office"),
                                       New System.Data.DataColumn("Department"),
                                       New System.Data.DataColumn("Company"),
                                       New System.Data.DataColumn("Alias")})
            If resultGAL IsNot Nothing Then
                For i = 0 To (resultGAL.Count - 1)
                    ' Only the first two entries of each result are copied into the Name and
                    ' email_Adress columns; the other six columns stay empty.
                    dataTable.Rows.Add(resultGAL(i)(0), resultGAL(i)(1))
                Next

            End If
            ' A tick is 100 ns, so 12,345,678 ticks give 1.2345678 seconds, shown by "{0:F}" with
            ' two decimals as 1.23, using the current culture's separator.
            EndTime = System.DateTime.Now
            elapsedTicks = EndTime.Ticks - startTime.Ticks
            elapsedSpan = New TimeSpan(elapsedTicks)

            If (dataTable.Rows.Count > 0) Then
                SearchResult = dataTable

                gvForwardUser.DataSource = dataTable
                gvForwardUser.DataBind()
                lblSearchInfo.Text = dataTable.Rows.Count & " " & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sResult) & " (" & String.Format("{0:F}", elapsedSpan.TotalSeconds) & " " & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSeconds) & ")"

            Else
                ' With no hits, one placeholder row carries the no-data message in the Name
                ' column. The grid is disabled so the row cannot be picked, and Accept is turned
                ' off.
                Dim c0 As String = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgNoDataFound)
                Dim c1 As String = String.Empty
                Dim c2 As String = String.Empty
                Dim c3 As String = String.Empty
                Dim c4 As String = String.Empty
                Dim c5 As String = String.Empty
                Dim c6 As String = String.Empty
                Dim c7 As String = String.Empty

                dataTable.Rows.Add(New Object() {c0, c1, c2, c3, c4, c5, c6, c7})

                gvForwardUser.DataSource = dataTable
                gvForwardUser.DataBind()
                gvForwardUser.Enabled = False

                ' The count leaves out the placeholder row, so the label reads 0 results.
                lblSearchInfo.Text = dataTable.Rows.Count - 1 & " " & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sResult) & " (" & String.Format("{0:F}", elapsedSpan.TotalSeconds) & " " & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSeconds) & ")"

                btnAccept.Enabled = False
            End If
            btnSearch.Enabled = True
        Catch exp As Exception
            ' Any other failure shows the service-desk message and re-enables the grid and the
            ' search button so the user can try again.
            ShowWarning(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearchDeputyNotPossible) & Environment.NewLine & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sContactServiceDesk))
            gvForwardUser.Enabled = True
            btnSearch.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Restores both content areas from session and shows the main buttons only when the address
    ''' list is hidden; a warning raised during a search therefore returns to the search panel.
    ''' </summary>
    Sub btnWarningClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        pnlWarning.Visible = False
        pnlGlobalAdressList.Visible = CType(Session("bVisible_pnlGlobalAdressList"), Boolean)
        fwdUserControl.Visible = CType(Session("bVisible_fwdUserControl"), Boolean)
        pnlMainButtons.Visible = Not pnlGlobalAdressList.Visible
    End Sub

    ''' <summary>
    ''' This handler is also attached to btnCancel.Click, as btnNewEditDelete_click is, and it
    ''' likewise sets the cancel flag and redirects to Default.aspx.
    ''' </summary>
    Protected Sub btnCancelSelect_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        gSettings.userCancelledAction = True
        Response.Redirect("Default.aspx", True)
    End Sub

    ''' <summary>
    ''' Stores the selected row's value; btnAccept_ServerClick reads it and PreRender uses it to
    ''' mark the row again.
    ''' </summary>
    Protected Sub gvForwardUser_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gvForwardUser.SelectedIndexChanged
        gSettings.SelectedEMailin_GAL = CStr(gvForwardUser.SelectedValue)
    End Sub

    ''' <summary>
    ''' Runs after the event handlers on each request. Accept starts disabled and is enabled only if
    ''' a rebound row's email_Adress equals the stored selection, so that column must match the
    ''' grid's selected value.
    ''' </summary>
    Protected Sub gvForwardUser_PreRender(sender As Object, e As EventArgs) Handles gvForwardUser.PreRender
        Dim _row As GridDataItem
        btnAccept.Enabled = False
        If SearchResult Is Nothing AndAlso Not gvForwardUser.Enabled Then Exit Sub
        gvForwardUser.DataSource = SearchResult
        gvForwardUser.DataBind()
        For Each _row In gvForwardUser.Items
            If _row.DataItem("email_Adress") = gSettings.SelectedEMailin_GAL Then
                _row.Selected = True
                btnAccept.Enabled = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Ticking the box with no user opens the address list, which leaves the box unticked until a
    ''' user is accepted. Unticking it while a user is set clears tbUser, so the box and the field
    ''' stay in step.
    ''' </summary>
    Protected Sub cbForward_CheckedChanged(sender As Object, e As EventArgs) Handles cbForward.CheckedChanged
        If String.IsNullOrEmpty(tbUser.Text) Then
            HandleOpenGAL()
        End If

        If String.IsNullOrEmpty(tbUser.Text) Then
            cbForward.Checked = False
        End If

        If cbForward.Checked.GetValueOrDefault() = False AndAlso Not String.IsNullOrEmpty(tbUser.Text) Then
            tbUser.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Fills the button labels, field labels and all eight grid headers from the language container
    ''' for gSettings.UserLanguage; Page_Load calls it on every request, postbacks included.
    ''' </summary>
    Protected Sub setLanguage()
        DirectCast(btnClose.FindControl("lblClose"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sClose)
        DirectCast(btnCancel.FindControl("lblCancel"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCancel)
        DirectCast(btnSave.FindControl("lblSave"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sNext)
        DirectCast(btnPrevious.FindControl("lblPrevious"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sPrevious)

        DirectCast(btnCancelSelection.FindControl("lblCancelSelection"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCancel)
        DirectCast(btnAccept.FindControl("lblAccept"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sApply)

        lblInputRequired.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAsterixInputrequired)

        lblSelectUser.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSelectDelegate)
        cbForward.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sForward)
        lblfwdRequired.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAsterix)

        lblSelectBeforeApply.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgSelectBeforeApply)
        lblMe.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSelectFromGlobalAdressList)
        lblInfo.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearchMin2Chars)

        tbSearchFor.Label = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearchlbl)
        numMaxResults.Label = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sMaxresults)

        DirectCast(btnSearchOpen.FindControl("lblSearchOpen"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearch)
        DirectCast(btnSearch.FindControl("lblSearch"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sStartSearch)

        gvForwardUser.Columns(0).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sName)
        gvForwardUser.Columns(1).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sEMail)
        gvForwardUser.Columns(2).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sPosition)
        gvForwardUser.Columns(3).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sTelephone)
        gvForwardUser.Columns(4).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sOffice)
        gvForwardUser.Columns(5).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDepartment)
        gvForwardUser.Columns(6).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCompany)
        gvForwardUser.Columns(7).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAlias)

        ' The INI text replaces the localised forward label when it is set, and the placeholder
        ' starts in English. Languages starting with "de" then switch to the German INI text and
        ' the German placeholder.
        If Not String.IsNullOrEmpty(mySettingsOof.INI_ForwardTo_EN) Then cbForward.Text = mySettingsOof.INI_ForwardTo_EN

        tbSearchFor.Attributes.Add("PlaceHolder", "Enter search value")

        If (Not gSettings.UserLanguage.ToLower.StartsWith("en") AndAlso gSettings.UserLanguage.ToLower.StartsWith("de")) Then
            If Not String.IsNullOrEmpty(mySettingsOof.INI_ForwardTo_DE) Then cbForward.Text = mySettingsOof.INI_ForwardTo_DE
            tbSearchFor.Attributes.Add("PlaceHolder", "Suche nach, hier eingeben")
        End If
    End Sub

End Class
