' Edits one absence entry held in gSettings.Item, either a new one or an existing one, and
' validates it before passing it to the next page. On the first request, Page_Load copies the item
' into the controls with FillForm, applies the configured locks with InitForm, and fills the time
' and time-zone combos. On Save, FillItem copies the controls back into the item, and
' CheckDataForSave and CheckConflicts must both pass before the redirect to OofAction2.aspx.
' Cancel clears the item and returns to Default.aspx. The hidden literals ltjcboof and ltjcbSched
' carry the two checkbox states across postbacks as "True"/"False" text, and FillItem reads them
' back. ShowWarning hides the main buttons until btnClose brings them back.
Imports System.Web.UI.WebControls
Imports galnetix.Services
Imports Independentsoft.Webdav
Imports NLog
Imports Telerik.Web.UI

Public Class OofActionPage
    Inherits BasePage

    Protected WithEvents myPanel As Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents hlBack As System.Web.UI.WebControls.HyperLink
    Protected WithEvents ltActionHeader As System.Web.UI.WebControls.Literal
    Protected WithEvents RadWizard As Telerik.Web.UI.RadWizard
    Protected WithEvents RadWizardStep1 As Telerik.Web.UI.RadWizardStep
    Protected WithEvents RadWizardStep2 As Telerik.Web.UI.RadWizardStep
    Protected WithEvents RadWizardStep3 As Telerik.Web.UI.RadWizardStep
    Protected WithEvents lblNotes As Telerik.Web.UI.RadLabel
    Protected WithEvents cboSubject As Telerik.Web.UI.RadComboBox

    Protected WithEvents jcbOOF As Telerik.Web.UI.RadCheckBox
    ''' <summary>
    ''' Holds jcbOOF's checked state as boolean text; FillItem and jcbOOF_CheckedChanged parse it
    ''' with CBool, so it must always contain "True" or "False".
    ''' </summary>
    Protected WithEvents ltjcboof As System.Web.UI.WebControls.Literal
    Protected WithEvents pnlScheduled As System.Web.UI.WebControls.Panel
    Protected WithEvents jcbSched As Telerik.Web.UI.RadCheckBox

    ''' <summary>
    ''' Mirror of jcbSched's state written by CheckControlState and FillForm; FillItem uses it to
    ''' decide whether start and end times are stored.
    ''' </summary>
    Protected WithEvents ltjcbSched As System.Web.UI.WebControls.Literal
    Protected WithEvents pnlDateTime As System.Web.UI.WebControls.Panel

    Protected WithEvents lblFrom As Telerik.Web.UI.RadLabel
    Protected WithEvents jsccStartDate As Telerik.Web.UI.RadDatePicker
    Protected WithEvents ltDatePickerStartDate As System.Web.UI.WebControls.Literal
    Protected WithEvents pnlStartTime As System.Web.UI.WebControls.Panel
    Protected WithEvents jsccStartTime As Telerik.Web.UI.RadComboBox

    Protected WithEvents lblTo As Telerik.Web.UI.RadLabel
    Protected WithEvents jsccEndDate As Telerik.Web.UI.RadDatePicker
    Protected WithEvents ltDatePickerEndDate As System.Web.UI.WebControls.Literal
    Protected WithEvents pnlEndTime As System.Web.UI.WebControls.Panel
    Protected WithEvents jsccEndTime As Telerik.Web.UI.RadComboBox

    Protected WithEvents pnlUiSwitchOnNow As System.Web.UI.WebControls.Panel
    Protected WithEvents lblSwitch As Telerik.Web.UI.RadLabel
    Protected WithEvents uiSwitchOnNow As Telerik.Web.UI.RadCheckBox
    Protected WithEvents pnljsccSwitchDate As System.Web.UI.WebControls.Panel
    Protected WithEvents jsccSwitchDate As Telerik.Web.UI.RadDatePicker
    Protected WithEvents ltDatePickerActivateDate As System.Web.UI.WebControls.Literal
    Protected WithEvents pnljsccSwitchTime As System.Web.UI.WebControls.Panel
    Protected WithEvents jsccSwitchTime As Telerik.Web.UI.RadComboBox
    Protected WithEvents pnlDatepickerError As System.Web.UI.WebControls.Panel
    Protected WithEvents lblDatepickerError As System.Web.UI.WebControls.Label
    Protected WithEvents lblNotice As Telerik.Web.UI.RadLabel
    Protected WithEvents tbNotesXtnd As Telerik.Web.UI.RadTextBox
    Protected WithEvents lblTimezone As Telerik.Web.UI.RadLabel
    Protected WithEvents CTZComboBox As Telerik.Web.UI.RadComboBox
    Protected WithEvents lblTemplate As Telerik.Web.UI.RadLabel
    Protected WithEvents tbTemplate As Telerik.Web.UI.RadTextBox
    Protected WithEvents btnGetTemplate As Telerik.Web.UI.RadButton

    Protected WithEvents pnlSelectTemplate As System.Web.UI.WebControls.Panel
    Protected WithEvents lblSelectTemplate As Telerik.Web.UI.RadLabel
    Protected WithEvents cboTemplates As Telerik.Web.UI.RadComboBox
    Protected WithEvents btnAcceptTemplate As Telerik.Web.UI.RadButton
    Protected WithEvents btnClear As Telerik.Web.UI.RadButton

    Protected WithEvents pnlWarning As System.Web.UI.WebControls.Panel
    Protected WithEvents lblWarning As Telerik.Web.UI.RadLabel
    Protected WithEvents btnClose As Telerik.Web.UI.RadButton

    Protected WithEvents pnlQuestion As System.Web.UI.WebControls.Panel
    Protected WithEvents lblQuestion As Telerik.Web.UI.RadLabel
    Protected WithEvents btnYes As Telerik.Web.UI.RadButton
    Protected WithEvents btnNo As Telerik.Web.UI.RadButton

    Protected WithEvents pnlMainButtons As System.Web.UI.WebControls.Panel
    Protected WithEvents lblInputRequired As Telerik.Web.UI.RadLabel
    Protected WithEvents btnSave As Telerik.Web.UI.RadButton
    Protected WithEvents btnCancel As Telerik.Web.UI.RadButton
    Protected WithEvents RadAjaxLoadingPanel1 As Telerik.Web.UI.RadAjaxLoadingPanel
    Private Log As Logger = LogManager.GetLogger("OofActionPage")
    ''' <summary>
    ''' English defaults; setLanguage replaces all three with localized strings at the start of
    ''' every request.
    ''' </summary>
    Protected sStartDateAfterEndDate As String = "Error: End date before start date."
    Protected sSwitchDateTooEarly As String = "Warning: Switch date more than 5 days before start date."
    Protected sSwitchDateAfterStart As String = "Error: Switch date after start date."

    ''' <summary>
    ''' Starts from RColor, but Page_Load overwrites it with the globally configured required color
    ''' on every request.
    ''' </summary>
    Public SubjectColor As Drawing.Color = RColor

    ''' <summary>
    ''' Backing field for Tzi; it stays Nothing until the setter runs.
    ''' </summary>
    Private _tzi As TimeZoneInfo

    ''' <summary>
    ''' Runs on every request: it guards against a missing item, resets transient panels, and
    ''' localizes the labels. Only the first request loads data into the controls; postbacks keep
    ''' the control state.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If gSettings.Item Is Nothing Then
            ' Passing True ends the response, so no code below runs without an item to edit.
            Response.Redirect("Default.aspx", True)
        End If

        ' Warning, question and template panels start hidden on each request, so ShowWarning or
        ' btnGetTemplate must show them again in the same request for them to appear.
        pnlMainButtons.Visible = True
        pnlQuestion.Visible = False
        pnlWarning.Visible = False
        ltjcboof.Visible = False
        ltjcbSched.Visible = False
        pnlSelectTemplate.Visible = False
        tbTemplate.Enabled = False

        setLanguage()

        ' RequiredColor is an ARGB integer turned into a color for the required subject field.
        SubjectColor = Drawing.Color.FromArgb(gSettings.GlobalSettings.RequiredColor)
        If Not IsPostBack Then
            Select Case gSettings.ActionMode
                Case CloudSettings.myMode.EditData
                    FillForm()

                    InitForm(False)
                    ltActionHeader.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgEditAppointment)
                Case CloudSettings.myMode.NewData, CloudSettings.myMode.NewSerieData
                    ' For a fresh new entry, From, To and Switchfrom all start on today's date so
                    ' the pickers open on today.
                    If Not gSettings.Action1Done Then
                        With gSettings.Item
                            .From = Today.ToShortDateString
                            .To = .From
                            .Switchfrom = .From
                        End With
                    End If

                    ' FillForm must run before InitForm, because InitForm's forced checkbox states
                    ' override what FillForm copied from the item, and its closing
                    ' CheckControlState recomputes the time fields from the final states.
                    FillForm()

                    InitForm(True)
                    ltActionHeader.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgCreateAppointment)
            End Select

            ' The third argument is the value to preselect; the switch time is built from the hour
            ' and minute without zero-padding, so 09:05 is passed as 9:5.
            WebFormHelperService.fillTimeCombo(jsccStartTime, 0, gSettings.Item.TFrom)
            WebFormHelperService.fillTimeCombo(jsccEndTime, 1, gSettings.Item.TTo)
            WebFormHelperService.fillTimeCombo(jsccSwitchTime, 1, gSettings.Item.Switchfrom.Hour.ToString & ":" & gSettings.Item.Switchfrom.Minute.ToString)

            WebFormHelperService.InitTimeZoneComboBox(CTZComboBox)

            ' Existing entries reopen in their saved time zone; new ones start from the user's own
            ' zone.
            If gSettings.ActionMode = CloudSettings.myMode.EditData Then
                WebFormHelperService.SetSelectedTimezoneInComboBox(CTZComboBox, gSettings.Item.UserTimezone)
            Else
                WebFormHelperService.SetSelectedTimezoneFromUserData(CTZComboBox)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the configured locks to the checkboxes and time-zone field. Later rules win: if both
    ''' CheckScheduledMessage and UnCheckScheduledMessage are set, jcbSched ends up unchecked and
    ''' disabled.
    ''' </summary>
    Sub InitForm(NewMode As Boolean)
        If Not NewMode Then
            'NO Change in Editmode allowed
            jcbOOF.Enabled = False
        Else
            'New Ooo
            If Not TempDatesAllowed Then
                ' When temporary date ranges are not allowed, each new entry is forced to be
                ' all-day.
                jcbOOF.Checked = True
                jcbOOF.Enabled = False
            Else
                jcbOOF.Enabled = True
            End If
        End If

        If CheckScheduledMessage Then
            jcbSched.Checked = True
            jcbSched.Enabled = False
        End If

        If UnCheckScheduledMessage Then
            jcbSched.Checked = False
            jcbSched.Enabled = False
        End If

        ' This lock applies in both modes and also syncs ltjcboof, so FillItem reads True even
        ' though the box is disabled.
        If DisableFullDayAppointmentCheckfield Then
            jcbOOF.Checked = True
            ltjcboof.Text = jcbOOF.Checked.ToString
            jcbOOF.Enabled = False
        End If

        If DisableTimezone Then
            lblTimezone.Enabled = False
            CTZComboBox.Enabled = False
        End If

        If HideTimezone Then
            lblTimezone.Visible = False
            CTZComboBox.Visible = False
        End If

        CheckControlState()
    End Sub


    ''' <summary>
    ''' Reacts to the all-day checkbox. When it is enabled, it records the new state and resets the
    ''' time, schedule and switch fields. When it is disabled, the change is undone from the hidden
    ''' literal.
    ''' </summary>
    Protected Sub jcbOOF_CheckedChanged(sender As Object, e As EventArgs) Handles jcbOOF.CheckedChanged
        If jcbOOF.Enabled Then
            ltjcboof.Text = jcbOOF.Checked.ToString
            jsccEndTime.Visible = Not jcbOOF.Checked
            jsccStartTime.Visible = Not jcbOOF.Checked

            ' The scheduled option is offered only when it is allowed globally and the entry is
            ' all-day; hiding it also clears it.
            If gSettings.GlobalSettings.AllowScheduled AndAlso jcbOOF.Checked Then
                jcbSched.Visible = True
                pnlScheduled.Visible = True
            Else
                jcbSched.Visible = False
                jcbSched.Checked = False
                pnlScheduled.Visible = False
            End If

            ' An all-day entry gets the 08:00–18:00 preset, but the time boxes stay hidden unless
            ' it is scheduled.
            If jcbOOF.Checked Then
                jsccStartTime.SelectedValue = "08:00"
                jsccEndTime.SelectedValue = "18:00"

                jsccStartTime.Visible = jcbSched.Checked
                jsccEndTime.Visible = jcbSched.Checked

                jsccSwitchDate.SelectedDate = jsccStartDate.SelectedDate
                jsccSwitchTime.SelectedValue = "00:00"
            Else
                ' A timed entry gets a two-hour window from the current whole hour, e.g. at 14:37
                ' it becomes 14:00 to 16:00.
                jsccStartTime.SelectedValue = Now.Hour.ToString("00") & ":00"
                jsccEndTime.SelectedValue = (Now.Hour + 2).ToString("00") & ":00"

                jsccSwitchDate.SelectedDate = jsccStartDate.SelectedDate
                jsccSwitchTime.SelectedValue = "00:00"
            End If
        Else
            ' A disabled box cannot be changed by the user, so its checked state is restored from
            ' ltjcboof.
            jcbOOF.Checked = CBool(ltjcboof.Text)
        End If

    End Sub

    ''' <summary>
    ''' Derives the time fields from the two checkboxes. The times are shown when the entry is
    ''' scheduled or not all-day, and a null Checked counts as False. Scheduled entries get
    ''' 01:00–23:00; all others get the current-hour two-hour window.
    ''' </summary>
    Private Sub CheckControlState()
        ltjcbSched.Text = jcbSched.Checked.ToString

        jsccEndTime.Visible = jcbSched.Checked.GetValueOrDefault OrElse Not jcbOOF.Checked.GetValueOrDefault
        jsccStartTime.Visible = jcbSched.Checked.GetValueOrDefault OrElse Not jcbOOF.Checked.GetValueOrDefault

        If jcbSched.Checked.GetValueOrDefault Then
            jsccStartTime.SelectedValue = "01:00"
            jsccEndTime.SelectedValue = "23:00"

            If jsccEndTime.SelectedValue = "00:00" Then
                jsccStartTime.SelectedValue = "01:00"
            End If

            If jsccEndTime.SelectedValue = "00:00" Then
                jsccEndTime.SelectedValue = "23:00"
            End If
        Else
            jsccStartTime.SelectedValue = Now.Hour.ToString("00") & ":00"
            jsccEndTime.SelectedValue = (Now.Hour + 2).ToString("00") & ":00"
        End If
    End Sub

    ''' <summary>
    ''' Hides the Save/Cancel panel while the warning shows, so the user must close it with btnClose
    ''' before continuing.
    ''' </summary>
    Protected Sub ShowWarning(sText As String)
        pnlWarning.Visible = True
        lblWarning.Text = sText
        pnlMainButtons.Visible = False
    End Sub

    ''' <summary>
    ''' Intentionally empty handler for PreInit.
    ''' </summary>
    Private Sub Page_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreInit

    End Sub



    Sub btnWarningClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        pnlWarning.Visible = False
        pnlMainButtons.Visible = True
    End Sub

    ''' <summary>
    ''' Both edit and new modes follow the same Save path. The redirect happens only when validation
    ''' and the conflict check both pass; otherwise the page re-renders with the warning that
    ''' ShowWarning set.
    ''' </summary>
    Sub btnNewEditDelete_click(sender As Object, e As EventArgs) Handles btnSave.Click, btnCancel.Click
        If sender.Equals(btnSave) Then
            Select Case gSettings.ActionMode
                Case CloudSettings.myMode.EditData
                    FillItem(gSettings.mySelected_user.Mail)

                    If CheckDataForSave() Then
                        If CheckConflicts(gSettings.Item, gSettings.mySelected_user.Mail) Then
                            Response.Redirect("OofAction2.aspx", True)
                        End If
                    End If
                Case CloudSettings.myMode.NewData, CloudSettings.myMode.NewSerieData
                    FillItem(gSettings.mySelected_user.Mail)

                    If CheckDataForSave() Then
                        If CheckConflicts(gSettings.Item, gSettings.mySelected_user.Mail) Then
                            Response.Redirect("OofAction2.aspx", True)
                        End If
                    End If
            End Select
        ElseIf sender.Equals(btnCancel) Then
            ' Clearing the item means a later visit to this page without a new item is sent back
            ' to Default.aspx by the guard in Page_Load.
            gSettings.userCancelledAction = True
            gSettings.Item = Nothing

            Response.Redirect("Default.aspx", True)
        End If
    End Sub

    ''' <summary>
    ''' Validates the item after FillItem. The subject (Notes) must be filled in, and To may lie at
    ''' most maxAppointmentDuration months after From.
    ''' </summary>
    Private Function CheckDataForSave() As Boolean
        If String.IsNullOrEmpty(gSettings.Item.Notes) Then
            Log.Debug("MBox btOk_Click DateEditorForm 2")
            ShowWarning(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.PleaseSelectSubject))
            Return False
        Else
            Dim D1 As Date = gSettings.Item.From
            Dim D2 As Date = gSettings.Item.To
            Dim maxMonth = gSettings.GlobalSettings.maxAppointmentDuration

            ' AddMonths keeps the day but clips it to the month's end. With From 31 Jan and a
            ' limit of 1, the limit is 28 Feb (29 in leap years), so To 1 Mar is rejected while To
            ' on the limit itself is accepted.
            If D2 > D1.AddMonths(maxMonth) Then
                Log.Debug("MBox btOk_Click 2a")
                ShowWarning(String.Format(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.MaximumRangeReached), maxMonth))
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Any conflicting appointment returned by the service blocks the save and shows the localized
    ''' conflict warning.
    ''' </summary>
    Friend Function CheckConflicts(info As UserPropertiesInfo, sMailbox As String) As Boolean
        If gSettings.cWS.Service_Appointment_GetConflicts(info).Count > 0 Then
            ShowWarning(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.ScheduleConfilctswithExist))
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Loads the subject list and copies the item's fields into the controls. It also decides
    ''' whether Save is usable and clears globalRecurrence for entries that are not linked.
    ''' </summary>
    Private Sub FillForm()
        cboSubject.BackColor = RColor

        cboSubject.Items.Clear()

        Try
            '' add default text into combobox 
            For i As Integer = 0 To gSettings.GlobalSettings.DEFSubject_All_Languages.Count - 1
                ' Subjects are matched to the user's language case-insensitively; for example,
                ' "DE" matches "de".
                If gSettings.GlobalSettings.DEFSubject_All_Languages(i).Recognition.ToLower = gSettings.UserLanguage.ToLower Then
                    Dim add As Boolean = True
                    Try
                        ' Only sessions explicitly flagged as not super-master lose the subject
                        ' equal to the Shutdown setting. When the flag is missing, every subject
                        ' is listed, and if the check throws, the subject is still added.
                        If Session("isSuperMaster") IsNot Nothing Then
                            If Session("isSuperMaster") = False Then
                                If Not String.IsNullOrEmpty(gSettings.GlobalSettings.Shutdown) Then
                                    If gSettings.GlobalSettings.Shutdown.ToLower = gSettings.GlobalSettings.DEFSubject_All_Languages(i).Subject.ToLower Then
                                        add = False
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        add = True

                        Log.Debug("Add Subject Item ERROR: " & ex.Message)
                    End Try

                    If add Then
                        cboSubject.Items.Add(gSettings.GlobalSettings.DEFSubject_All_Languages(i).Subject)
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

        cboSubject.SelectedIndex = -1

        For i As Integer = 0 To gSettings.GlobalSettings.DEFSubject.Count - 1
            ' A blank subject configured for the language adds one empty entry, so the combo can
            ' show no subject.
            If gSettings.GlobalSettings.DEFSubject(i).Recognition.ToLower = gSettings.UserLanguage.ToLower AndAlso gSettings.GlobalSettings.DEFSubject(i).Subject = String.Empty Then
                cboSubject.Items.Add("")
                Exit For
            End If
        Next

        If cboSubject.Items.Count > 0 Then
            cboSubject.SelectedIndex = -1

            ' Preselects the first default subject for the language that exists in the list; an
            ' existing item's Notes below still overrides the visible text.
            For i As Integer = 0 To gSettings.GlobalSettings.DEFSubject.Count - 1
                If gSettings.GlobalSettings.DEFSubject(i).Recognition.ToLower = gSettings.UserLanguage.ToLower Then
                    Dim itm As RadComboBoxItem = cboSubject.Items.FindItemByText(gSettings.GlobalSettings.DEFSubject(i).Subject)

                    If itm IsNot Nothing Then
                        itm.Selected = True
                        Exit For
                    End If
                End If
            Next
        End If

        With gSettings.Item
            If Not String.IsNullOrEmpty(.Notes) Then
                cboSubject.Text = .Notes
            End If

            tbNotesXtnd.Text = .NoteXtnd
            jcbOOF.Checked = .OutOfOffice
            ltjcboof.Text = .OutOfOffice.ToString

            jsccStartTime.SelectedValue = .From
            jsccEndTime.SelectedValue = .To

            jsccSwitchDate.SelectedDate = .Switchfrom
            jsccSwitchTime.SelectedValue = .Switchfrom.ToString("HH:mm")

            If gSettings.GlobalSettings.AllowScheduled AndAlso jcbOOF.Checked Then
                jcbSched.Visible = True
                pnlScheduled.Visible = True
            Else
                jcbSched.Visible = False
                pnlScheduled.Visible = False
            End If

            ' FillItem stores empty TFrom for unscheduled all-day entries, so a non-empty TFrom on
            ' an all-day item marks it as scheduled.
            If jcbSched.Visible AndAlso Not String.IsNullOrEmpty(.TFrom) Then
                jcbSched.Checked = True
            Else
                jcbSched.Checked = False
            End If

            ltjcbSched.Text = jcbSched.Checked.ToString

            ' Template fields appear when templates are enabled globally or by the page parameter.
            ' The text box itself is shown only to members of the template group, and Page_Load
            ' keeps it disabled so it is set through the picker or cleared.
            If gSettings.GlobalSettings.AllowDateTemplate Then
                lblTemplate.Visible = True
                tbTemplate.Visible = CheckMemberShip(gSettings.GlobalSettings.GroupTemplates)
                btnGetTemplate.Visible = True
                tbTemplate.Text = .Template
            ElseIf AllowDateTemplateParam Then
                lblTemplate.Visible = True
                tbTemplate.Visible = CheckMemberShip(gSettings.GlobalSettings.GroupTemplates)
                btnGetTemplate.Visible = True
                tbTemplate.Text = .Template
            Else
                lblTemplate.Visible = False
                tbTemplate.Visible = False
                btnGetTemplate.Visible = False
                tbTemplate.Text = ""
            End If

            jsccStartDate.SelectedDate = .From
            jsccEndDate.SelectedDate = .To

            ' Items without a time zone default to this Windows time-zone ID.
            If String.IsNullOrEmpty(.UserTimezone) Then
                .UserTimezone = "W. Europe Standard Time"
            End If

            ' An item with a ChangeKey or MasterKey cannot be saved from this page; only unlinked
            ' entries reset the global recurrence.
            If Not String.IsNullOrEmpty(.ChangeKey) Then
                btnSave.Enabled = False
            ElseIf Not String.IsNullOrEmpty(.MasterKey) Then
                btnSave.Enabled = False
            Else
                gSettings.globalRecurrence = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns True for the login "admin" (any case) or when no group is configured. Otherwise it
    ''' compares the group name case-insensitively with the user's directory groups, and any
    ''' exception is logged and yields False.
    ''' </summary>
    Private Function CheckMemberShip(sGroup As String) As Boolean
        Try
            If gSettings.mySelected_user.Login.ToLower = "admin" Then
                Return True
            End If

            If String.IsNullOrEmpty(sGroup) Then
                Return True
            End If

            Dim groupList As List(Of String) = New List(Of String)
            groupList = myADcontroller.GetUserMemberOf(gSettings.mySelected_user.Login)
            groupList.Sort()

            For Each sGroupName In groupList
                If sGroup.ToLower = sGroupName.ToLower Then
                    Return True
                End If
            Next
        Catch ex As Exception
            Log.Debug("MessageSearchForm ex1: " & ex.ToString)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' The setter replaces the zone only when none is set or the new one has a different Id.
    ''' </summary>
    Public Property Tzi As TimeZoneInfo
        Get
            Return _tzi
        End Get
        Set(value As TimeZoneInfo)
            If Tzi Is Nothing OrElse Tzi.Id <> value.Id Then
                _tzi = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copies the controls into gSettings.Item for the given mailbox. The hidden literals decide
    ''' the all-day and scheduled states, and the category ID is derived from them.
    ''' </summary>
    Public Overridable Sub FillItem(sMailBox As String)
        With gSettings.Item
            .SAMAccountName = sMailBox
            .Category = "Abwesend/Out-Of-Office"
            ' All-day entries are filed as "Abwesend/Out-Of-Office", all others as
            ' "Sonstiges/Other", and CategoryID below follows this choice.
            If Not jcbOOF.Checked.GetValueOrDefault Then
                .Category = "Sonstiges/Other"
            End If
            .Notes = cboSubject.Text
            .NoteXtnd = tbNotesXtnd.Text

            ' The extended note is capped at 500 characters; a 620-character note keeps its first
            ' 500.
            If .NoteXtnd.Length > 500 Then
                .NoteXtnd = .NoteXtnd.Substring(0, 500)
            End If

            ' The box stays enabled in the rendered page if the save fails, so
            ' jcbOOF_CheckedChanged then accepts later changes to it.
            If Not jcbOOF.Enabled Then
                jcbOOF.Enabled = True
            End If

            .OutOfOffice = jcbOOF.Checked

            .OutOfOffice = CBool(ltjcboof.Text)

            ' Times are stored for scheduled entries and for timed entries; an unscheduled all-day
            ' entry stores empty times, which FillForm relies on.
            If CBool(ltjcbSched.Text) Then
                .TFrom = jsccStartTime.Text
                .TTo = jsccEndTime.Text
            Else
                If Not .OutOfOffice Then
                    .TFrom = jsccStartTime.Text
                    .TTo = jsccEndTime.Text
                Else
                    .TFrom = String.Empty
                    .TTo = String.Empty
                End If
            End If

            ' Requires a selected time zone item; its value is stored as the entry's zone ID.
            .UserTimezone = CTZComboBox.SelectedItem.Value
            .Template = tbTemplate.Text

            .From = jsccStartDate.SelectedDate
            .To = jsccEndDate.SelectedDate

            If uiSwitchOnNow.Checked Then
                ' "Switch now" uses the current hour and minute on today's date and drops the
                ' seconds, so 14:37:52 becomes 14:37.
                .Switchfrom = Today.AddHours(Now.Hour).AddMinutes(Now.Minute)
            Else
                Try
                    ' The switch time is read as "H:mm". An empty time, or one that fails to parse
                    ' or add, falls back to midnight on the switch date and shows the exception
                    ' text. An empty switch date takes the start date.
                    If Not String.IsNullOrEmpty(jsccSwitchTime.Text) Then
                        Dim arTime() As String = Split(jsccSwitchTime.Text, ":")
                        Dim sHours As Integer = arTime(0)
                        Dim sMins As Integer = arTime(1)

                        Try
                            ' For example, a switch date of 12 Mar with "8:30" gives 12 Mar 08:30;
                            ' without a switch date the start date is used.
                            .Switchfrom = jsccSwitchDate.SelectedDate.GetValueOrDefault(.From).AddHours(sHours).AddMinutes(sMins)
                        Catch ex As Exception
                            ShowWarning(ex.ToString)
                            .Switchfrom = jsccSwitchDate.SelectedDate.GetValueOrDefault(.From).AddHours(0).AddMinutes(0)
                        End Try
                    Else
                        .Switchfrom = jsccSwitchDate.SelectedDate.GetValueOrDefault(.From).AddHours(0).AddMinutes(0)
                    End If
                Catch ex As Exception
                    ShowWarning(ex.ToString)
                    .Switchfrom = jsccSwitchDate.SelectedDate.GetValueOrDefault(.From).AddHours(0).AddMinutes(0)
                End Try
            End If

            ' CategoryID is 0 for out-of-office without a forward, 1 for out-of-office with a
            ' forward, and 5 for other entries.
            If .Category = "Abwesend/Out-Of-Office" Then
                If String.IsNullOrEmpty(.Forward) Then
                    .CategoryID = 0
                Else
                    .CategoryID = 1
                End If
            Else
                .CategoryID = 5
            End If

        End With
    End Sub

    ''' <summary>
    ''' Toggling the schedule resets both time boxes to the preset for the new state.
    ''' </summary>
    Private Sub jcbSched_CheckedChanged(sender As Object, e As EventArgs) Handles jcbSched.CheckedChanged
        CheckControlState()
    End Sub

    ''' <summary>
    ''' The accept button and a direct combo selection both take the template through
    ''' checkTemplateSelection.
    ''' </summary>
    Private Sub btnAcceptTemplate_ServerClick(sender As Object, e As EventArgs) Handles btnAcceptTemplate.Click
        checkTemplateSelection()
    End Sub

    Private Sub btnClear_ServerClick(sender As Object, e As EventArgs) Handles btnClear.Click
        tbTemplate.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Opens the template picker. The placeholder "---" comes first, and the template cache is
    ''' loaded from the service when it is empty. Templates starting with "--" are hidden from
    ''' sessions flagged as not master. The current template is preselected when it exists in the
    ''' cache.
    ''' </summary>
    Private Sub btnGetTemplate_ServerClick(sender As Object, e As EventArgs) Handles btnGetTemplate.Click
        cboTemplates.Items.Clear()

        cboTemplates.Items.Add("---")

        If gSettings.GlobalSettings.Templates.Count = 0 Then
            Log.Debug("OofAction.aspx CheckAndRedirect: Init OOF Templates.")

            gSettings.GlobalSettings.Templates = gSettings.cWS.Service_Template_List_All()

            Log.Debug("OofAction.aspx CheckAndRedirect: Init OOF Templates. Done.")
        End If

        For i As Integer = 0 To gSettings.GlobalSettings.Templates.Count - 1
            ' Hidden only when the isMaster flag exists and is False; a missing flag shows every
            ' template.
            If Not (gSettings.GlobalSettings.Templates(i).StartsWith("--") AndAlso Session("isMaster") IsNot Nothing AndAlso Not Session("isMaster")) Then
                cboTemplates.Items.Add(gSettings.GlobalSettings.Templates(i))
            End If
        Next

        cboTemplates.Sort = RadComboBoxSort.Ascending

        cboTemplates.SortItems()

        If Not String.IsNullOrEmpty(tbTemplate.Text) Then
            If gSettings.GlobalSettings.Templates.Contains(tbTemplate.Text) Then
                cboTemplates.SelectedValue = tbTemplate.Text
            End If
        End If

        ' Page_Load hides this panel on each request, so it shows only in the response to this
        ' click.
        pnlSelectTemplate.Visible = True
    End Sub


    ''' <summary>
    ''' With "switch now" checked, the date and time pickers are hidden and FillItem uses the
    ''' current time instead.
    ''' </summary>
    Private Sub uiSwitchOnNow_CheckedChanged(sender As Object, e As EventArgs) Handles uiSwitchOnNow.CheckedChanged

        pnljsccSwitchDate.Visible = Not uiSwitchOnNow.Checked
        pnljsccSwitchTime.Visible = Not uiSwitchOnNow.Checked

    End Sub


    Private Sub cboTemplates_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTemplates.SelectedIndexChanged
        checkTemplateSelection()
    End Sub

    ''' <summary>
    ''' The placeholder "---" means no template and clears the field.
    ''' </summary>
    Private Sub checkTemplateSelection()
        If cboTemplates.Text = "---" Then
            tbTemplate.Text = String.Empty
        Else
            tbTemplate.Text = cboTemplates.Text
        End If
    End Sub

    ''' <summary>
    ''' Keeps the end time at least 30 minutes after the start. Both values are parsed as times of
    ''' day, and a value that cannot be parsed is logged and reverted to its previous selection.
    ''' </summary>
    Private Sub jsccStartTime_SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs) Handles jsccStartTime.SelectedIndexChanged, jsccEndTime.SelectedIndexChanged
        If sender.Equals(jsccStartTime) Then
            Try
                Dim startDate As Date = DateTime.Parse(e.Value)
                Dim tempEndDate As Date = DateTime.Parse(jsccEndTime.SelectedValue)

                ' Changing the start pushes the end forward: start 17:45 with end 18:00 is only 15
                ' minutes, so the end becomes 18:15.
                If DateDiff(DateInterval.Minute, startDate, tempEndDate) < 30 Then
                    jsccEndTime.SelectedValue = startDate.AddMinutes(30).ToString("HH:mm")
                End If
            Catch ex As Exception
                Log.Error("jsccStartTime_SelectedIndexChanged 0: " & ex.Message)

                jsccStartTime.SelectedValue = e.OldValue
            End Try
        ElseIf sender.Equals(jsccEndTime) Then
            Try
                Dim endDate As Date = DateTime.Parse(e.Value)
                Dim tempStartDate As Date = DateTime.Parse(jsccStartTime.SelectedValue)

                ' Changing the end pulls the start 30 minutes back, e.g. start 10:00 with a new
                ' end of 10:15 moves the start to 09:30. A start at 00:00 cannot move back, so the
                ' end is moved to 30 minutes after the chosen end instead.
                If DateDiff(DateInterval.Minute, tempStartDate, endDate) < 30 Then
                    If tempStartDate.TimeOfDay <> TimeSpan.Zero Then
                        jsccStartTime.SelectedValue = tempStartDate.AddMinutes(-30).ToString("HH:mm")
                    Else
                        jsccEndTime.SelectedValue = endDate.AddMinutes(30).ToString("HH:mm")
                    End If
                End If
            Catch ex As Exception
                Log.Error("jsccStartTime_SelectedIndexChanged 1: " & ex.Message)

                jsccEndTime.SelectedValue = e.OldValue
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Localizes the messages, wizard titles, button captions and labels for the user's language on
    ''' every request. The button captions are Literal children found by ID, so each button must
    ''' contain its lbl literal or the cast fails.
    ''' </summary>
    Protected Sub setLanguage()
        ' Display Language Strings 
        sStartDateAfterEndDate = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sStartDateAfterEndDate)
        sSwitchDateTooEarly = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSwitchDateTooEarly)
        sSwitchDateAfterStart = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSwitchDateAfterStart)

        RadWizardStep1.Title = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sStep1)
        RadWizardStep2.Title = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sStep2)
        RadWizardStep3.Title = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sStep3)

        CType(btnClose.FindControl("lblClose"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sClose)
        CType(btnYes.FindControl("lblYes"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sYes)
        CType(btnNo.FindControl("lblNo"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sNo)

        CType(btnCancel.FindControl("lblCancel"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCancel)
        CType(btnSave.FindControl("lblSave"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sNext)

        jcbOOF.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAllDayOOF)
        jcbSched.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sScheduled)

        lblInputRequired.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAsterixInputrequired)

        lblFrom.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sFromlbl)
        lblTo.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sTo)
        lblNotice.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sNote)
        lblSwitch.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSwitchAt)
        uiSwitchOnNow.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSwitchNow)

        lblTimezone.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sTimezone)

        lblNotes.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAsterixSubject)
        lblTemplate.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sTemplate)
        lblSelectTemplate.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sTemplates)

        ' A configured English note replaces the localized notice. For languages starting with
        ' "de", a configured German note takes precedence; "fr" with an English note set shows the
        ' English note.
        If Not String.IsNullOrEmpty(mySettingsOof.INI_Note_EN) Then
            lblNotice.Text = mySettingsOof.INI_Note_EN
        End If

        If Not gSettings.UserLanguage.ToLower.StartsWith("en") AndAlso gSettings.UserLanguage.ToLower.StartsWith("de") Then
            If Not String.IsNullOrEmpty(mySettingsOof.INI_Note_DE) Then
                lblNotice.Text = mySettingsOof.INI_Note_DE
            End If
        End If
    End Sub

End Class
