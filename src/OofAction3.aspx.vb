' Drives the last wizard step for an out-of-office period. It previews the auto-reply texts built
' from a template. On Save it creates the calendar appointment through ModBase.gSettings.cWS,
' copies it into public and personal folders, and can turn the mailbox auto-reply on at once. All
' state lives in ModBase.gSettings: Item carries the period and options, and ActionMode picks the
' path in Page_Load and in the button handlers. FillForm fills the controls from Item, then
' ShowPreview reads them back through FillItem and builds the preview through SwitchToOutOfOffice,
' whose SetStateToExchange writes the auto-reply.
Imports System.Web.UI.WebControls
Imports galnetix.classes
Imports galnetix.clsCheckAppointment
Imports Independentsoft.Exchange
Imports NLog
Imports Telerik.Web.UI
Imports Microsoft.VisualBasic

Public Class OofAction3Page
    Inherits BasePage

    ''' <summary>
    ''' Logger shared by every method of the page; the error paths write here instead of failing the
    ''' request.
    ''' </summary>
    Private Log As Logger = LogManager.GetLogger("OofActionPage")

    ''' <summary>
    ''' Per-request helper bound to a mailbox user. Page_Load creates it only on the first load, so
    ''' on a postback it is Nothing until the save path or OnNewOrEditOofAppointment creates it.
    ''' </summary>
    Private _resource As UserResource
    ' The answer to the switch question, once given, for the edit's second pass through Save.
    Private _switchAnswer As Boolean? = Nothing

    ''' <summary>
    ''' External auto-reply HTML, built by SwitchToOutOfOffice and ReplaceMyText, shown in
    ''' iFrameExternal and sent by SetStateToExchange as the external reply.
    ''' </summary>
    Private _sMessageExternal As String = String.Empty
    ''' <summary>
    ''' Internal auto-reply HTML, built alongside the external text; SetStateToExchange uses it only
    ''' when cbUseSameMessage is unchecked.
    ''' </summary>
    Private _sMessageIternal As String = String.Empty

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Without both a current item and a selected user there is nothing to show, so the request
        ' ends here with a redirect.
        If ModBase.gSettings.Item Is Nothing AndAlso ModBase.gSettings.mySelected_user Is Nothing Then
            Response.Redirect("Default.aspx", EndResponse:=True)
        End If

        ' The panels and hidden literals are reset on every request. ShowWarning and the question
        ' branch then switch on only the panels they need.
        pnlMainButtons.Visible = True
        pnlQuestion.Visible = False
        pnlWarning.Visible = False
        ltcbSendOutside.Visible = False
        ltcbUseSameMessage.Visible = False
        ltrbSendAll.Visible = False
        ltrbSendJustKnown.Visible = False


        ' Control texts are set on every request, before any mode branch, so even the warning and
        ' question panels appear in the user's language.
        setLanguage()

        ModBase.gSettings.Action2Done = True


        ' The mode-specific setup runs only on the first GET. Postbacks rely on view state and on
        ' the values kept in ModBase.gSettings.Item.
        If Not IsPostBack Then


            Select Case ModBase.gSettings.ActionMode
                ' Display mode shows only the auto-reply currently stored on the user's
                ' OofSettings, not a template, and disables Previous and Save.
                Case CloudSettings.myMode.Display
                    ShowWarning(ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sThisViewShowJustCurrentState))
                    btnPrevious.Enabled = False
                    btnSave.Enabled = False

                    _sMessageExternal = String.Empty
                    _sMessageIternal = String.Empty
                    If ModBase.gSettings.mySelected_user.OofSettings.InternalReply IsNot Nothing Then
                        Console.WriteLine("InternalReply = " & ModBase.gSettings.mySelected_user.OofSettings.InternalReply.Message)
                        _sMessageIternal = getOofMessageRepresentation(ModBase.gSettings.mySelected_user.OofSettings.InternalReply.Message, True)
                        ' srcdoc lets the iframe render the HTML body directly without loading a
                        ' separate URL.
                        iFrameInternal.Attributes.Add("srcdoc", _sMessageIternal)

                    End If
                    If ModBase.gSettings.mySelected_user.OofSettings.ExternalReply IsNot Nothing Then
                        Console.WriteLine("ExternalReply = " & ModBase.gSettings.mySelected_user.OofSettings.ExternalReply.Message)
                        _sMessageExternal = getOofMessageRepresentation(ModBase.gSettings.mySelected_user.OofSettings.ExternalReply.Message, True)
                        iFrameExternal.Attributes.Add("srcdoc", _sMessageExternal)

                    End If


                    ltActionHeader.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgDisplayAppointment)


                Case CloudSettings.myMode.DisplayPreview
                    _resource = New UserResource(ModBase.gSettings.mySelected_user)
                    ' With a change key present, the item is fetched again from the service so the
                    ' preview matches the stored appointment rather than a possibly stale copy.
                    If Not String.IsNullOrEmpty(ModBase.gSettings.Item.ChangeKey) Then
                        ModBase.gSettings.Item = ModBase.gSettings.cWS.Service_Appointments_Get_by_ItemID_With_ChangeKey(ModBase.gSettings.Item)
                    End If
                    FillForm()
                    InitForm()
                    ltActionHeader.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgEditAppointment)

                    btnPrevious.Enabled = False
                    btnSave.Enabled = False


                    ShowWarning(ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sThisViewShowJustCurrentState))

                ' SetData builds the preview and then writes the state to the mailbox at once,
                ' because SwitchToOutOfOffice is called with JustRefreshInfo False, and then
                ' leaves the page.
                Case CloudSettings.myMode.SetData
                    _resource = New UserResource(ModBase.gSettings.mySelected_user)
                    FillForm()
                    InitForm()
                    ltActionHeader.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgEditAppointment)


                    btnPrevious.Enabled = False
                    btnSave.Enabled = False

                    ShowWarning(ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sThisViewShowJustCurrentState))

                    SwitchToOutOfOffice(ModBase.gSettings.Item, False)
                    Response.Redirect("Default.aspx", EndResponse:=True)
                ' EditData keeps Previous and Save enabled; saving replaces the existing
                ' appointment in btnNewEditDelete_click.
                Case CloudSettings.myMode.EditData
                    _resource = New UserResource(ModBase.gSettings.mySelected_user)
                    FillForm()
                    InitForm()
                    ltActionHeader.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgEditAppointment)


                Case CloudSettings.myMode.NewData
                    _resource = New UserResource(ModBase.gSettings.mySelected_user)
                    FillForm()
                    InitForm()
                    ' NewData hides pnlGroup on the first load.
                    pnlGroup.Visible = False
                    ltActionHeader.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgCreateAppointment)
                Case CloudSettings.myMode.NewSerieData
                    _resource = New UserResource(ModBase.gSettings.mySelected_user)
                    FillForm()
                    InitForm()

                    ltActionHeader.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgCreateRecurringAppointment)
            End Select
        End If

        If ModBase.gSettings.Item IsNot Nothing Then
            ' Status line built from the item's dates, the "hours:minutes" strings TFrom and TTo,
            ' and Switchfrom, shown on every request.
            Literal1.Text = "From: " & ModBase.gSettings.Item.From & " (" & ModBase.gSettings.Item.TFrom & ") " & "To: " & ModBase.gSettings.Item.To & " (" & ModBase.gSettings.Item.TTo & ") " & "Switch: " & ModBase.gSettings.Item.Switchfrom
        End If
    End Sub

    ''' <summary>
    ''' Applies the ModParam overrides after FillForm. When either flag is set, the outside-send
    ''' choice is forced and all three controls are locked. If both SetSendJustToRecipient and
    ''' SetSendtoall are set, SetSendtoall wins because it runs second.
    ''' </summary>
    Sub InitForm()

        If ModParam.SetSendAutomaticReply = True Then
            cbSendOutside.Checked = True
            If ModParam.SetSendJustToRecipient = True Then
                rbSendAll.Checked = False
                rbSendJustKnown.Checked = True
            End If
            If ModParam.SetSendtoall = True Then
                rbSendJustKnown.Checked = False
                rbSendAll.Checked = True
            End If
            ' The hidden literals keep the forced values so the CheckedChanged handlers can
            ' restore the locked controls if a postback changes them.
            ltrbSendJustKnown.Text = rbSendJustKnown.Checked.ToString
            ltrbSendAll.Text = rbSendAll.Checked.ToString
            cbSendOutside.Enabled = False
            rbSendJustKnown.Enabled = False
            rbSendAll.Enabled = False
        End If

        If ModParam.SetNoSendAutomaticReply = True Then
            cbSendOutside.Checked = False
            If ModParam.SetSendJustToRecipient = True Then
                rbSendAll.Checked = False
                rbSendJustKnown.Checked = True
            End If
            If ModParam.SetSendtoall = True Then
                rbSendJustKnown.Checked = False
                rbSendAll.Checked = True
            End If
            ltrbSendJustKnown.Text = rbSendJustKnown.Checked.ToString
            ltrbSendAll.Text = rbSendAll.Checked.ToString
            cbSendOutside.Enabled = False
            rbSendJustKnown.Enabled = False
            rbSendAll.Enabled = False
        End If


    End Sub


    ''' <summary>
    ''' Turns a stored or template reply into HTML for an iframe. The helper wraps plain text in a
    ''' div and turns newlines into &lt;br&gt;. The marker checks then decide whether a leftover
    ''' newline still needs &lt;br&gt;. With JustBody True only the inner body is kept; for example
    ''' "&lt;html&gt;&lt;body class='a'&gt;Hi&lt;/body&gt;&lt;/html&gt;" yields "Hi". On any error
    ''' the raw input is returned, and an empty input gives an empty result.
    ''' </summary>
    Public Function getOofMessageRepresentation(OofMessage As String, JustBody As Boolean) As String
        Dim sOofMessage As String = String.Empty
        Dim sFontString As String = String.Empty

        Try
            If Not String.IsNullOrEmpty(OofMessage) Then

                sOofMessage = GetOofMessageHtmlRepresentation(OofMessage, sFontString)

            End If
            Dim bHTML As Boolean = False
            ' The "<body" and "<div>" checks compare case-sensitively, while the "<br />" and
            ' "<font>" checks lower-case the text first.
            If sOofMessage.IndexOf("<body") > -1 Then bHTML = True
            If Not bHTML AndAlso sOofMessage.IndexOf("<div>") > -1 Then bHTML = True
            If Not bHTML AndAlso sOofMessage.ToLower().IndexOf("<br />") > -1 Then bHTML = True
            If Not bHTML AndAlso sOofMessage.ToLower().IndexOf("<font>") > -1 Then bHTML = True
            If bHTML = False Then sOofMessage = sOofMessage.Replace(Environment.NewLine, "<br>")
        Catch ex As Exception
            Log.Debug(String.Format("Error in UserResource->getOofMessageRepresentation: {0}", ex.ToString))
            sOofMessage = OofMessage
        End Try
        If JustBody Then
            If sOofMessage.ToLower().IndexOf("<body") > -1 Then
                ' Cuts to the start of the body tag and then past its closing ">", so body
                ' attributes are dropped along with the tag.
                sOofMessage = sOofMessage.Substring(sOofMessage.ToLower().IndexOf("<body"))
                sOofMessage = sOofMessage.Substring(sOofMessage.ToLower().IndexOf(">") + 1)
                ' Without a closing body tag IndexOf returns -1 and Substring throws. The empty
                ' Catch then keeps everything after the opening tag.
                Try
                    sOofMessage = sOofMessage.Substring(0, sOofMessage.ToLower().IndexOf("</body"))
                Catch ex As Exception

                End Try

            End If
        End If

        Return sOofMessage
    End Function

    ''' <summary>
    ''' Wraps the source in a div. For text without "&lt;/html&gt;", newlines first become
    ''' &lt;br&gt;, so "Away" + newline + "Back soon" becomes "&lt;div&gt;Away&lt;br&gt;Back
    ''' soon&lt;/div&gt;". Text already starting with "&lt;div&gt;" in any case is returned
    ''' unwrapped. A non-empty FontString is placed inside the div before the text, with a closing
    ''' &lt;/font&gt;. The only caller passes an empty FontString. Null or empty input returns an
    ''' empty string, and errors are logged and return an empty string.
    ''' </summary>
    Private Function GetOofMessageHtmlRepresentation(ByVal source As String, ByVal FontString As String) As String
        Log.Debug("GetOofMessageHtmlRepresentation - 1")
        Log.Trace("Source: " & source)

        If String.IsNullOrEmpty(source) Then Return String.Empty

        Try
            Dim sNewOofMessage As String = source
            If sNewOofMessage.LastIndexOf(Environment.NewLine) > 1 Then
                sNewOofMessage = sNewOofMessage.Substring(0, sNewOofMessage.LastIndexOf(Environment.NewLine) - 2)
            End If
            If Not source.ToLower.Contains("</html>") Then
                source = source.Replace(Environment.NewLine, "<br>")

            End If

            If String.IsNullOrEmpty(FontString) Then
                If Not source.ToLower.StartsWith("<div>") Then source = String.Format("<div>{0}</div>", source)
            Else


                If Not source.ToLower.StartsWith("<div>") Then source = String.Format("<div>{0}{1}</font></div>", FontString, source)
            End If

            Return source
        Catch ex As Exception
            Log.Error("ERROR GetOofMessageHtmlRepresentation: " & ex.ToString)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Shows a message in the warning panel and hides the main buttons. btnCloseWarning_ServerClick
    ''' brings them back or leaves the page.
    ''' </summary>
    Private Sub ShowWarning(ByVal sText As String)
        pnlWarning.Visible = True
        lblWarning.Text = sText

        pnlMainButtons.Visible = False
    End Sub

    Private Sub Page_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit

    End Sub

    ''' <summary>
    ''' Validates the item before any write. It first copies the send and type options from the
    ''' controls through FillItem, so later steps see the user's current choices. On failure it
    ''' shows a warning and returns False.
    ''' </summary>
    Private Function CheckDataForSave() As Boolean
        FillItem()

        If ModBase.gSettings.ForwardRequired Then
            If String.IsNullOrEmpty(ModBase.gSettings.Item.Forward) = True Then
                ShowWarning(ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.Forwarduserrequired))
                Return False
            End If
        End If

        ' Notes serves as the subject, so an empty Notes blocks the save with the subject message.
        If String.IsNullOrEmpty(ModBase.gSettings.Item.Notes) Then
            Log.Debug("MBox btOk_Click DateEditorForm 2")
            ShowWarning(ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.PleaseSelectSubject))
            Return False
        End If

        Dim MaxFrom As Date = ModBase.gSettings.Item.From
        Dim MaxTo As Date = ModBase.gSettings.Item.To
        Dim maxAppointmentDuration As Integer = ModBase.gSettings.GlobalSettings.maxAppointmentDuration

        ' The period may last at most maxAppointmentDuration calendar months from From. With a
        ' limit of 3, a From on the 10th allows a To up to the 10th three months later; one day
        ' past that is refused. A limit of 0 refuses any To after From.
        If MaxTo > MaxFrom.AddMonths(maxAppointmentDuration) Then
            Log.Debug("MBox btOk_Click 2a")
            ShowWarning(String.Format(ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.MaximumRangeReached), maxAppointmentDuration))
            Return False
        End If

        Return True
    End Function

    Sub btnNewEditDelete_click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrevious.Click, btnSave.Click, btnCancel.Click, btnProcessGroup.Click


        If sender.Equals(btnSave) Then
            Try
                ' The time zone is needed by SetStateToExchange to convert the schedule to UTC. An
                ' unknown or empty id is ignored, and Tzi keeps its earlier value.
                Dim oTimeZoneInfo As System.TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(ModBase.gSettings.Item.UserTimezone)
                ModBase.gSettings.Tzi = oTimeZoneInfo
            Catch _ex As Exception
            End Try
            Select Case ModBase.gSettings.ActionMode
                Case CloudSettings.myMode.EditData

                    ' An edit is validated before the question, so an invalid edit never reaches
                    ' the delete.
                    If CheckDataForSave() = False Then Exit Sub

                    ' When the period covers the current time, the user is asked whether to switch
                    ' the auto-reply on now. The old appointment is deleted only once the answer is
                    ' in (btnQuestionClick runs Save again with it), so leaving at the question
                    ' keeps it.
                    If _switchAnswer Is Nothing AndAlso clsCheckAppointment.CheckIf_Appointment_IsInTime_WithDateTime(ModBase.gSettings.Item, Now(), True) Then
                        pnlMainButtons.Visible = False
                        pnlQuestion.Visible = True
                        lblQuestion.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.CurrentDayinRange) & Environment.NewLine &
                            ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.ShouldIChangeorRefresh)
                        Exit Sub
                    End If

                    ' If the delete fails, the save stops and nothing is recreated.
                    Try
                        ModBase.gSettings.cWS.Service_Appointment_Delete(ModBase.gSettings.Item.ExchangeID)
                    Catch ex As Exception
                        ShowWarning(ex.Message)
                        Exit Sub
                    End Try


                    ' Items of AppointmentType 2 have no public copy to remove, so the public
                    ' folder is only cleaned for other types and when a folder name is set.
                    If ModBase.gSettings.GlobalSettings.SetPublic Then
                        If ModBase.gSettings.Item.AppointmentType <> 2 Then
                            If ModBase.gSettings.GlobalSettings.PublicFolder <> String.Empty Then
                                Try
                                    If _resource Is Nothing Then
                                        _resource = New UserResource(ModBase.gSettings.mySelected_user)
                                    End If
                                    ' A failure here shows a warning but does not stop the save;
                                    ' the new appointment is still created.
                                    _resource.DateKillInPublicFolder2010(ModBase.gSettings.Item)

                                Catch ex As Exception
                                    Log.Debug("MBox 191")
                                    ShowWarning(ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.CouldNotDeleteInPublic) & ": " & ex.ToString)
                                End Try
                            End If
                        End If
                    End If

                    ' The personal-folder copy is removed whenever SetLocal is on, whatever the
                    ' appointment type. Failures only warn.
                    If ModBase.gSettings.GlobalSettings.SetLocal Then
                        Try
                            'Wenn vorhanden dann löschen
                            If _resource Is Nothing Then
                                _resource = New UserResource(ModBase.gSettings.mySelected_user)
                            End If

                            _resource.DateKillInLocalFolder2010("", ModBase.gSettings.Item)


                        Catch ex As Exception
                            Log.Debug("MBox 193")
                            ShowWarning(ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.CouldNotDeleteInPersonal))

                        End Try

                    End If
                    ' Yes passes True to OnNewOrEditOofAppointment.
                    If OnNewOrEditOofAppointment(ModBase.gSettings.Item, _switchAnswer.GetValueOrDefault) Then
                        Response.Redirect("Default.aspx", EndResponse:=True)
                    End If

                ' A new appointment that covers the current time waits for the yes/no answer;
                ' otherwise it is created without switching the auto-reply on.
                Case CloudSettings.myMode.NewData, CloudSettings.myMode.NewSerieData
                    If CheckDataForSave() Then

                        If clsCheckAppointment.CheckIf_Appointment_IsInTime_WithDateTime(ModBase.gSettings.Item, Now(), True) Then
                            pnlMainButtons.Visible = False
                            pnlQuestion.Visible = True
                            lblQuestion.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.CurrentDayinRange) & Environment.NewLine &
                                ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.ShouldIChangeorRefresh)

                            Exit Sub
                        Else
                            If OnNewOrEditOofAppointment(ModBase.gSettings.Item, False) Then
                                Response.Redirect("Default.aspx", EndResponse:=True)
                            End If
                        End If
                    End If
            End Select
        ElseIf sender.Equals(btnProcessGroup) Then
            Select Case ModBase.gSettings.ActionMode
                Case CloudSettings.myMode.NewData
                    If CheckDataForSave() Then

                        If Not String.IsNullOrEmpty(GroupCombo.SelectedValue) Then
                            If OnNewOrEditOofAppointmentForGroup(ModBase.gSettings.Item, False, GroupCombo.SelectedValue) Then
                                Response.Redirect("Default.aspx", EndResponse:=True)
                            End If
                        End If
                    End If

            End Select

        ElseIf sender.Equals(btnPrevious) Then
            ' Previous goes back to the forward step, unless that step is disabled, in which case
            ' it goes to the date step for series or single periods.
            If ModParam.DisableForwardPanel Then
                If ModBase.gSettings.ActionMode = CloudSettings.myMode.NewSerieData Then
                    Response.Redirect("OofActionSerie.aspx", EndResponse:=True)
                Else
                    Response.Redirect("OofAction.aspx", EndResponse:=True)
                End If
            Else
                Response.Redirect("OofAction2.aspx", EndResponse:=True)
            End If
        ElseIf sender.Equals(btnCancel) Then
            ' The flag lets the start page tell a cancelled wizard from a completed one.
            ModBase.gSettings.userCancelledAction = True
            Response.Redirect("Default.aspx", EndResponse:=True)
        End If



    End Sub

    ''' <summary>
    ''' Creates the same appointment for every member of sGroup. The info object is shared across
    ''' the loop, so eMail and ExchangeID are overwritten for each member before that member's
    ''' folder copies. An exception from any step outside the inner Try blocks ends the loop;
    ''' earlier members keep their appointments, and the function returns False with a warning.
    ''' </summary>
    Friend Function OnNewOrEditOofAppointmentForGroup(info As UserPropertiesInfo, SwitchToOoF As Boolean, sGroup As String) As Boolean

        Try

            ' For a period with a time of day, the "hours:minutes" strings replace the time on
            ' From and To. For example, a TFrom of "08:30" gives the From date at 08:30. A value
            ' without a colon makes ts(1) throw, which the outer Catch turns into False.
            If ModBase.gSettings.Item.OutOfOffice = False Then
                If String.IsNullOrEmpty(ModBase.gSettings.Item.TFrom) = False Then
                    Dim ts() As String
                    ts = Split(ModBase.gSettings.Item.TFrom, ":")
                    Dim tH As Integer = CInt(ts(0))
                    Dim tM As Integer = CInt(ts(1))
                    ModBase.gSettings.Item.From = ModBase.gSettings.Item.From.Date.AddHours(tH).AddMinutes(tM)

                    ts = Split(ModBase.gSettings.Item.TTo, ":")
                    tH = CInt(ts(0))
                    tM = CInt(ts(1))
                    ModBase.gSettings.Item.To = ModBase.gSettings.Item.To.Date.AddHours(tH).AddMinutes(tM)


                End If
            End If

            Dim oUsersInGroup As List(Of OofUser) = UserFromAnyWhere.Instance.GetAzureUsersFromGroup(sGroup)

            For _user As Integer = 0 To oUsersInGroup.Count - 1

                ' A fresh resource per member, so each member's details fill info before the
                ' create call.
                _resource = New UserResource(oUsersInGroup(_user))
                Try
                    Log.Debug("MBox 182")
                    _resource.FillSelectedUser(info)
                Catch ex As Exception
                    Log.Debug("MBox 182a: " & ex.ToString)
                End Try

                info.eMail = oUsersInGroup(_user).Mail

                ' The shared recurrence from ModBase.gSettings is used for every member, so a
                ' series is created identically for all.
                info.ExchangeID = ModBase.gSettings.cWS.Service_Appointment_Create(info, ModBase.gSettings.globalRecurrence)
                Dim _or As clsOoFReplacement = New clsOoFReplacement
                If (ModBase.gSettings.GlobalSettings.SetPublic = True) And (info.AppointmentType <> 2) Then
                    If Not ModBase.gSettings.GlobalSettings.PublicFolder = String.Empty Then
                        ' The public entry text is PublicText with this member's variables
                        ' replaced, followed by the notes in brackets, for example "Absent
                        ' [Holiday]".
                        Dim _s As String = _or.ReplaceTxTVariable(oUsersInGroup(_user), ModBase.gSettings.GlobalSettings.PublicText, True, ModBase.gSettings.GlobalSettings)
                        Try
                            _resource.DateToPublicFolder2010(info.ExchangeID, info.From, info.To, _s & " [" & info.Notes & "]", info.OutOfOffice, ModBase.gSettings.globalRecurrence, info.UserTimezone)

                        Catch ex As Exception
                            Log.Debug("MBox 183: " & ex.ToString)
                            ShowWarning(ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.CouldNotSetInPublic))
                        End Try
                    End If
                End If

                If ModBase.gSettings.GlobalSettings.SetLocal = True Then
                    Dim _s As String = _or.ReplaceTxTVariable(oUsersInGroup(_user), ModBase.gSettings.GlobalSettings.PublicText, True, ModBase.gSettings.GlobalSettings)
                    Try
                        _resource.DateToLocalFolder2010("", info.ExchangeID, info.From, info.To, _s & " [" & info.Notes & "]", "", info.OutOfOffice, ModBase.gSettings.globalRecurrence, info.UserTimezone)
                    Catch ex As Exception
                        Log.Debug("MBox 184")
                        ShowWarning(ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.CouldNotSetInPersonal))
                    End Try
                End If
                ' The only caller passes False, so no member's auto-reply is switched from here.
                ' When True, items of AppointmentType 1 would still be skipped.
                If SwitchToOoF Then
                    If info.AppointmentType <> 1 Then
                        SwitchToOutOfOffice(info, False)
                    End If
                End If
            Next


            Return True
        Catch ex As Exception
            ShowWarning(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles the answer to the period-covers-now question. Yes means the auto-reply is switched
    ''' on at once.
    ''' </summary>
    Sub btnQuestionClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnYes.Click, btnNo.Click
        Dim bSwitchToOoF As Boolean = False
        If sender.Equals(btnYes) Then
            bSwitchToOoF = True
        End If

        Select Case ModBase.gSettings.ActionMode
            Case CloudSettings.myMode.EditData
                ' The edit's Save goes on with the answer: the old appointment is replaced now.
                _switchAnswer = bSwitchToOoF
                ' The direct call runs within this same postback, so the field just set is what
                ' the Save branch sees.
                btnNewEditDelete_click(btnSave, e)
                Exit Sub
            Case CloudSettings.myMode.NewData, CloudSettings.myMode.NewSerieData
                If OnNewOrEditOofAppointment(ModBase.gSettings.Item, bSwitchToOoF) Then
                    Response.Redirect("Default.aspx", EndResponse:=True)
                Else
                    Exit Sub
                End If
        End Select
        ' Reached only for modes other than the three above, since those branches either redirect
        ' or exit.
        pnlQuestion.Visible = False
        pnlMainButtons.Visible = True

    End Sub

    ''' <summary>
    ''' Forward settings for the auto-reply texts and the mailbox. The recipient comes from the
    ''' selected user, while the deliver-too and info-only flags come from the current item.
    ''' </summary>
    Public Function GetForwardInfo() As ForwardInfo

        Dim t As ForwardInfo = New ForwardInfo
        t.AltRecipient = ModBase.gSettings.mySelected_user.AltRecipient
        t.DeliverAndRedirect = ModBase.gSettings.Item.ToMeToo
        t.InfoOnly = ModBase.gSettings.Item.ForwardInfoOnly
        Return t
    End Function

#Region "OOFTimeSwitch"
    ''' <summary>
    ''' True when today falls between From and To, or when Switchfrom has passed and To is not yet
    ''' before today. Today is midnight, so a To later the same day still counts; for example, a To
    ''' at 17:00 today passes Today &lt;= To.
    ''' </summary>
    Friend Function CheckCurrentDayInRange(info As UserPropertiesInfo) As Boolean
        Dim bReturn As Boolean = False

        If (Today >= info.From) And (Today <= info.To) Then
            bReturn = True
        End If

        If (info.Switchfrom <= Now()) And (Today <= info.To) Then
            bReturn = True
        End If

        Return bReturn
    End Function

    ''' <summary>
    ''' Creates one appointment for the selected user and copies it to the public and personal
    ''' folders. It can also switch the auto-reply on. Folder failures only warn. A failure in the
    ''' time parsing or the create call shows the message and returns False, so callers redirect
    ''' only on True.
    ''' </summary>
    Friend Function OnNewOrEditOofAppointment(info As UserPropertiesInfo, SwitchToOoF As Boolean) As Boolean

        Try

            ' Same time merge as the group version: From and To get the hours and minutes from
            ' TFrom and TTo when the period is not flagged OutOfOffice.
            If ModBase.gSettings.Item.OutOfOffice = False Then
                If String.IsNullOrEmpty(ModBase.gSettings.Item.TFrom) = False Then
                    Dim ts() As String

                    ts = Split(ModBase.gSettings.Item.TFrom, ":")
                    Dim tH As Integer = CInt(ts(0))
                    Dim tM As Integer = CInt(ts(1))
                    ModBase.gSettings.Item.From = ModBase.gSettings.Item.From.Date.AddHours(tH).AddMinutes(tM)

                    ts = Split(ModBase.gSettings.Item.TTo, ":")
                    tH = CInt(ts(0))
                    tM = CInt(ts(1))
                    ModBase.gSettings.Item.To = ModBase.gSettings.Item.To.Date.AddHours(tH).AddMinutes(tM)


                End If
            End If

            ' FillSelectedUser is called only when the resource is created here. When the edit
            ' path has already created _resource for the deletions, it is not called.
            If _resource Is Nothing Then
                _resource = New UserResource(ModBase.gSettings.mySelected_user)
                Try
                    Log.Debug("MBox 182")
                    _resource.FillSelectedUser(info)
                Catch ex As Exception
                    Log.Debug("MBox 182a: " & ex.ToString)
                End Try
            End If
            'Need to fill at least the email for public / private / etc.
            info.eMail = ModBase.gSettings.mySelected_user.Mail
            ' The returned ExchangeID is stored on info, so the public and local copies carry the
            ' new appointment's id.
            info.ExchangeID = ModBase.gSettings.cWS.Service_Appointment_Create(info, ModBase.gSettings.globalRecurrence)
            Dim _or As clsOoFReplacement = New clsOoFReplacement

            If (ModBase.gSettings.GlobalSettings.SetPublic = True) And (info.AppointmentType <> 2) Then
                If Not ModBase.gSettings.GlobalSettings.PublicFolder = String.Empty Then
                    Dim _s As String = _or.ReplaceTxTVariable(ModBase.gSettings.mySelected_user, ModBase.gSettings.GlobalSettings.PublicText, True, ModBase.gSettings.GlobalSettings)
                    Try
                        _resource.DateToPublicFolder2010(info.ExchangeID, info.From, info.To, _s & " [" & info.Notes & "]", info.OutOfOffice, ModBase.gSettings.globalRecurrence, info.UserTimezone)

                    Catch ex As Exception
                        Log.Debug("MBox 183: " & ex.ToString)
                        ShowWarning(ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.CouldNotSetInPublic))
                    End Try
                End If
            End If

            ' The local copy uses the same PublicText template as the public one, with the notes
            ' in brackets.
            If ModBase.gSettings.GlobalSettings.SetLocal = True Then
                Dim _s As String = _or.ReplaceTxTVariable(ModBase.gSettings.mySelected_user, ModBase.gSettings.GlobalSettings.PublicText, True, ModBase.gSettings.GlobalSettings)
                Try
                    _resource.DateToLocalFolder2010("", info.ExchangeID, info.From, info.To, _s & " [" & info.Notes & "]", "", info.OutOfOffice, ModBase.gSettings.globalRecurrence, info.UserTimezone)
                Catch ex As Exception
                    Log.Debug("MBox 184")
                    ShowWarning(ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.CouldNotSetInPersonal))
                End Try
            End If

            ' AppointmentType 1 is the calendar-only type, so it never switches the auto-reply
            ' even when the user answered yes.
            If SwitchToOoF Then
                If info.AppointmentType <> 1 Then
                    SwitchToOutOfOffice(info, False)
                End If

            End If
            Return True
        Catch ex As Exception
            ShowWarning(ex.Message)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds both reply texts from the template that CheckCurrentTemplate picks for the item,
    ''' fills in variables, and updates the preview iframes. With JustRefreshInfo False it also
    ''' writes the result to the mailbox. FillForm calls it with True (preview only), while SetData
    ''' and the save paths call it with False.
    ''' </summary>
    Private Sub SwitchToOutOfOffice(info As UserPropertiesInfo, JustRefreshInfo As Boolean)

        Dim sTemplate As String = ModBase.CheckCurrentTemplate(info, ModBase.gSettings.mySelected_user)
        Dim strTemp As String = ModBase.gSettings.cWS.Service_Template_Read(sTemplate)
        Log.Debug(String.Format("OofAction3.aspx SwitchToOutOfOffice: Template-loaded: {0}", sTemplate))
        ' A plain-text template gets "<br />" for each newline before conversion. This makes the
        ' later HTML check treat it as markup and keeps its line breaks.
        If strTemp.Contains("<br") = False Then
            _sMessageExternal = getOofMessageRepresentation(strTemp.Replace(vbNewLine, "<br />"), True)
            _sMessageIternal = getOofMessageRepresentation(strTemp.Replace(vbNewLine, "<br />"), True)
        Else
            _sMessageExternal = getOofMessageRepresentation(strTemp, True)
            _sMessageIternal = getOofMessageRepresentation(strTemp, True)
        End If

        'If the template holds ##oofexternal or ##oofinternal then cbUseSameMessage should be off
        If cbUseSameMessage.Visible Then
            If InStr(strTemp, "##oofexternal", CompareMethod.Binary) > 0 Then
                cbUseSameMessage.Checked = False
            End If
            If InStr(strTemp, "##oofinternal", CompareMethod.Binary) > 0 Then
                cbUseSameMessage.Checked = False
            End If
        End If
        'ForwardInfo
        Dim _fi As New ForwardInfo


        If Not String.IsNullOrEmpty(info.Forward) Then
            If ADConnected Then
                _fi.AltRecipient = myADcontroller.GetForwardUserBysAMAccountName(info)
            Else
                If Not String.IsNullOrEmpty(info.Forward) Then
                    Dim sForward As String = info.Forward
                    Dim sForwardCleaned As String = sForward
                    ' A forward written as "Display [abc]" keeps only the text inside the
                    ' brackets, "abc".
                    If sForward.IndexOf("[") > -1 Then

                        sForwardCleaned = sForward.Substring(sForward.IndexOf("[") + 1)
                        sForwardCleaned = sForwardCleaned.Substring(0, sForwardCleaned.IndexOf("]"))
                    End If
                    _fi.AltRecipient = sForwardCleaned

                End If
            End If
            _fi.DeliverAndRedirect = info.ToMeToo
            _fi.InfoOnly = info.ForwardInfoOnly

        End If

        ' Variables are replaced after the template is converted, so the replacements land inside
        ' the HTML body.
        ReplaceMyText(info.NoteXtnd)
        If JustRefreshInfo = False Then
            SetStateToExchange()
        End If

        ' The iframes are refreshed after any write, so they show the same texts that were sent.
        iFrameExternal.Attributes.Add("srcdoc", _sMessageExternal)
        iFrameInternal.Attributes.Add("srcdoc", _sMessageIternal)


    End Sub

    ''' <summary>
    ''' Builds the mailbox auto-reply from the current item and the preview texts and writes it
    ''' through _resource. The state is Enabled when TFrom is empty and becomes Scheduled
    ''' otherwise. TFrom and TTo must both be "hours:minutes" strings, or CInt or the array index
    ''' throws.
    ''' </summary>
    Public Sub SetStateToExchange()
        ' A new settings object is built each time, so earlier mailbox settings are replaced
        ' rather than merged.
        Dim _oof As New Independentsoft.Exchange.OutOfOffice

        _oof.State = OutOfOfficeState.Enabled

        If String.IsNullOrEmpty(ModBase.gSettings.Item.TFrom) = False Then
            _oof.State = OutOfOfficeState.Scheduled
            _oof.Duration = New TimeDuration()
            Dim ts() As String


            ts = Split(ModBase.gSettings.Item.TFrom, ":")
            Dim tH As Integer = CInt(ts(0))
            Dim tM As Integer = CInt(ts(1))
            ' Date drops any time of day already on From, so the hours that
            ' OnNewOrEditOofAppointment added earlier are not counted twice. For example, a From
            ' of 08:30 with a TFrom of "08:30" still starts at 08:30. The wall-clock time is taken in
            ' the zone stored in Tzi and sent as UTC.
            _oof.Duration.StartTime = TimeZoneInfo.ConvertTimeToUtc(New DateTime(ModBase.gSettings.Item.From.Ticks).Date.AddHours(tH).AddMinutes(tM), ModBase.gSettings.Tzi)

            ts = Split(ModBase.gSettings.Item.TTo, ":")
            tH = CInt(ts(0))
            tM = CInt(ts(1))
            _oof.Duration.EndTime = TimeZoneInfo.ConvertTimeToUtc(New DateTime(ModBase.gSettings.Item.To.Ticks).Date.AddHours(tH).AddMinutes(tM), ModBase.gSettings.Tzi)


        End If

        ' The internal reply starts as the external text and takes the separate internal text only
        ' when cbUseSameMessage is unchecked.
        _oof.ExternalReply = New ReplyBody
        _oof.ExternalReply.Message = _sMessageExternal

        _oof.InternalReply = New ReplyBody
        _oof.InternalReply.Message = _sMessageExternal
        If cbUseSameMessage.Checked = False Then _oof.InternalReply.Message = _sMessageIternal

        ' External audience defaults to none. It becomes All or KnownOnly only when outside
        ' sending is on and a radio is checked; with neither radio checked it stays None.
        _oof.ExternalAudience = ExternalAudience.None

        ' The settings are stored on the selected user before the audience is set, so the later
        ' changes apply to the same object passed to SetOofSettings.
        ModBase.gSettings.mySelected_user.OofSettings = _oof

        If (cbSendOutside.Checked = True) Then
            If (rbSendAll.Checked = True) Then
                'All und "wie setzen"
                ModBase.gSettings.mySelected_user.OofSettings.ExternalAudience = ExternalAudience.All
            Else
                If (rbSendJustKnown.Checked = True) Then

                    ModBase.gSettings.mySelected_user.OofSettings.ExternalAudience = ExternalAudience.KnownOnly
                End If
            End If
        Else
            ModBase.gSettings.mySelected_user.OofSettings.ExternalAudience = ExternalAudience.None
        End If

        _resource.SetOofSettings(ModBase.gSettings.mySelected_user.OofSettings, ModBase.gSettings.GlobalSettings)


        ' An unset attribute number defaults to "15" and is saved back into the global settings.
        ' It must parse as an integer index into xData, or CInt throws.
        If String.IsNullOrEmpty(ModBase.gSettings.GlobalSettings.xtensionAttribut) Then
            ModBase.gSettings.GlobalSettings.xtensionAttribut = "15"
        End If
        ' A user whose attribute holds "x", in any case, keeps the mailbox forwarding unchanged;
        ' for others forwarding is reset or set below.
        If String.Compare(ModBase.gSettings.mySelected_user.xData(CInt(ModBase.gSettings.GlobalSettings.xtensionAttribut)), "x", True) <> 0 Then
            If String.IsNullOrEmpty(ModBase.gSettings.Item.Forward) Then
                _resource.ResetForwardInfo()

            Else
                ' An info-only forward is mentioned in the reply text but not applied as real
                ' forwarding, so the mailbox forwarding is reset.
                If ModBase.gSettings.Item.ForwardInfoOnly = False Then
                    _resource.SetForwardInfo(GetForwardInfo(), ModBase.gSettings.GlobalSettings)
                Else
                    _resource.ResetForwardInfo()

                End If
            End If
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Replaces the text variables in both messages using a copy of the item's dates and times plus
    ''' the extra personal note. The external text is passed True and the internal text False.
    ''' </summary>
    Private Sub ReplaceMyText(ByVal personalInfo As String)
        Dim ppi As New UserPropertiesInfo
        With ModBase.gSettings.Item
            ppi.From = .From
            ppi.TFrom = .TFrom
            ppi.To = .To
            ppi.TTo = .TTo
        End With

        ppi.NoteXtnd = personalInfo

        Dim _fi As ForwardInfo = GetForwardInfo()
        _sMessageExternal = _resource.ReplaceTextVariables("NotDefinedEmpty", _sMessageExternal, ModBase.gSettings.CurrentUser_Appointments, _fi, ppi, True, ModBase.gSettings.GlobalSettings)
        _sMessageIternal = _resource.ReplaceTextVariables("NotDefinedEmpty", _sMessageIternal, ModBase.gSettings.CurrentUser_Appointments, _fi, ppi, False, ModBase.gSettings.GlobalSettings)


    End Sub


    ''' <summary>
    ''' Loads the controls from the item: ExtSend 2 means send to all outside senders, 1 to known
    ''' senders only, and any other value means off. It then builds the preview. Because ShowPreview
    ''' reads the controls back into the item, an ExtSend of 3 comes back as 0.
    ''' </summary>
    Private Sub FillForm()
        gbRecipient.Enabled = True

        If ModBase.gSettings.Item.ExtSend = 2 Then

            cbSendOutside.Checked = True
            rbSendAll.Checked = True
        ElseIf ModBase.gSettings.Item.ExtSend = 1 Then
            cbSendOutside.Checked = True
            rbSendJustKnown.Checked = True
        Else
            cbSendOutside.Checked = False
        End If

        ' The hidden literals record the loaded state so the locked controls can be restored on
        ' later postbacks.
        ltcbSendOutside.Text = cbSendOutside.Checked.GetValueOrDefault().ToString
        ltcbUseSameMessage.Text = cbUseSameMessage.Checked.GetValueOrDefault().ToString
        ltrbSendAll.Text = rbSendAll.Checked.ToString
        ltrbSendJustKnown.Text = rbSendJustKnown.Checked.ToString


        If ModBase.gSettings.GlobalSettings.ShowCalendarOptions Then
            pnlgbOptions.Visible = True

        Else
            pnlgbOptions.Visible = False
        End If

        ' A type outside 0 to 2 checks no radio, and FillItem then writes it back as 0.
        Select Case ModBase.gSettings.Item.AppointmentType
            Case 0
                'standard
                rbAppointmenttype0.Checked = True
            Case 1
                'Nur Eintrag in den Kalender
                rbAppointmenttype1.Checked = True
            Case 2
                'kein Eintrag in den Kalender
                rbAppointmenttype2.Checked = True
        End Select
        ShowPreview()

    End Sub

    ''' <summary>
    ''' FillItem must run first so SwitchToOutOfOffice chooses the template and texts from the
    ''' current control values.
    ''' </summary>
    Private Sub ShowPreview()
        FillItem()
        SwitchToOutOfOffice(ModBase.gSettings.Item, True)

    End Sub


    ''' <summary>
    ''' Copies the send and type choices from the controls into the item. With outside sending on
    ''' but neither radio checked, ExtSend keeps its previous value.
    ''' </summary>
    Public Sub FillItem()

        If cbSendOutside.Checked = True Then

            If rbSendAll.Checked = True Then
                'All und "wie setzen"
                ModBase.gSettings.Item.ExtSend = 2
            ElseIf rbSendJustKnown.Checked = True Then
                ModBase.gSettings.Item.ExtSend = 1

            End If
        Else
            ModBase.gSettings.Item.ExtSend = 0
        End If


        If rbAppointmenttype1.Checked Then
            ModBase.gSettings.Item.AppointmentType = 1
        ElseIf rbAppointmenttype2.Checked Then
            ModBase.gSettings.Item.AppointmentType = 2

        Else
            ModBase.gSettings.Item.AppointmentType = 0
        End If


    End Sub


    ''' <summary>
    ''' Closing the warning ends the read-only modes with a redirect; in the other modes it hides
    ''' the warning and brings the main buttons back.
    ''' </summary>
    Private Sub btnCloseWarning_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Dim bRespo As Boolean = False
        If CType(ModBase.gSettings.ActionMode, CloudSettings.myMode) = CloudSettings.myMode.Display Then
            bRespo = True
        End If
        If ModBase.gSettings.ActionMode = CloudSettings.myMode.DisplayPreview Then
            bRespo = True
        End If
        If bRespo Then
            Response.Redirect("Default.aspx", EndResponse:=True)
        End If
        pnlWarning.Visible = False
        pnlMainButtons.Visible = True


    End Sub

    Private Sub cbUseSameMessage_CheckedChanged(sender As Object, e As EventArgs) Handles cbUseSameMessage.CheckedChanged
        ltcbUseSameMessage.Text = cbUseSameMessage.Checked.GetValueOrDefault().ToString
    End Sub

    ''' <summary>
    ''' A locked checkbox, disabled by InitForm, is put back to its recorded value and nothing else
    ''' changes. Otherwise the new value is recorded; when on, the radios are enabled and their last
    ''' recorded choice is restored, and when off, they are disabled.
    ''' </summary>
    Private Sub cbSendOutside_CheckedChanged(sender As Object, e As EventArgs) Handles cbSendOutside.CheckedChanged
        If cbSendOutside.Enabled Then
            ltcbSendOutside.Text = cbSendOutside.Checked.GetValueOrDefault().ToString
        Else
            cbSendOutside.Checked = CType(ltcbSendOutside.Text, Boolean)
            Exit Sub
        End If

        If CType(ltcbSendOutside.Text, Boolean) Then
            rbSendJustKnown.Enabled = True
            rbSendAll.Enabled = True

            rbSendJustKnown.Checked = CType(ltrbSendJustKnown.Text, Boolean)
            rbSendAll.Checked = CType(ltrbSendAll.Text, Boolean)
        Else
            rbSendJustKnown.Enabled = False
            rbSendAll.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Records the radio choice only while both radios are enabled. Otherwise the recorded values
    ''' are put back, so a locked or disabled choice cannot change.
    ''' </summary>
    Private Sub rbSend(sender As Object, e As EventArgs) Handles rbSendJustKnown.CheckedChanged, rbSendAll.CheckedChanged
        If rbSendAll.Enabled = True AndAlso rbSendJustKnown.Enabled = True Then
            ltrbSendAll.Text = rbSendAll.Checked.ToString
            ltrbSendJustKnown.Text = rbSendJustKnown.Checked.ToString
        Else
            rbSendAll.Checked = CType(ltrbSendAll.Text, Boolean)
            rbSendJustKnown.Checked = CType(ltrbSendJustKnown.Text, Boolean)
        End If
    End Sub
    ''' <summary>
    ''' Sets every visible text from the user's language table. Each button label is a Literal
    ''' inside the button's template; if FindControl finds none, the .Text assignment throws.
    ''' </summary>
    Protected Sub setLanguage()
        RadWizardStep1.Title = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sStep1)
        RadWizardStep2.Title = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sStep2)
        RadWizardStep3.Title = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sStep3)

        CType(btnClose.FindControl("lblClose"), Literal).Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sClose)
        CType(btnYes.FindControl("lblYes"), Literal).Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sYes)
        CType(btnNo.FindControl("lblNo"), Literal).Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sNo)

        CType(btnCancel.FindControl("lblCancel"), Literal).Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCancel)


        CType(btnSave.FindControl("lblSave"), Literal).Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSave)
        CType(btnPrevious.FindControl("lblPrevious"), Literal).Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sPrevious)

        cbSendOutside.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSendOutside)
        gbOptions.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sOptions)
        gbRecipient.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sRecipient)

        lblInputRequired.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAsterixInputrequired)

        lblMessageInternal.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sMessageInternal)
        lblMessage.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sMessagelbl)


        cbUseSameMessage.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sUseSameMessage)

        rbAppointmenttype0.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDefault)
        rbAppointmenttype1.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sJustCalendarEntry)
        rbAppointmenttype2.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sNoCalendarEntry)

        rbSendAll.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSendAll)
        rbSendJustKnown.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSendJustKnown)


        uiGBPreview.Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sJustPreview)


        ' The group combo's header literals and empty-text hint are set here too, so
        ' GroupCombo.Header must contain both named literals.
        CType(GroupCombo.Header.FindControl("LiteralHeaderGroup"), Literal).Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sGroup)


        CType(GroupCombo.Header.FindControl("LiteralHeaderMembers"), Literal).Text = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sPrio)

        GroupCombo.EmptyMessage = ModBase.clr(ModBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.SearchTwoCharsMin)

    End Sub

End Class
