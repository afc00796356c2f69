Imports Telerik.Web.UI
Imports clCloudResult
Imports galnetix.clsLanguageStringContainer
Imports galnetix.OofUser
Imports Independentsoft.Exchange
Imports Newtonsoft.Json
Imports galnetix.Services
Imports System.Diagnostics
Imports NLog
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Web
''' <summary>
''' Code-behind for the main page. On each load it works out which mailbox is shown: the signed-in
''' user or another opened mailbox. It then reads settings, shows the current out-of-office state
''' and lists appointments in a Telerik grid. Buttons, grid commands and a page method route to
''' editing pages, or delete or end absences. State is shared with other pages through gSettings and
''' Session.
''' </summary>
Public Class DefaultPage
    Inherits BasePage

    ''' <summary>
    ''' Zone in which appointment and clock times are displayed. Page_Load builds it from the combo
    ''' box; rbAdmin_Click and rbUser_Click rebuild it from Session("AzureUserTimeone"). It is
    ''' handed to DisplayAppointments.
    ''' </summary>
    Private timeZoneToShow As TimeZoneInfo
    ''' <summary>
    ''' Zone ID taken from CTZComboBox. If reading the combo fails, it stays Nothing on this fresh
    ''' page instance, and FindSystemTimeZoneById then raises an ArgumentNullException.
    ''' </summary>
    Private timeZoneID As String
    ''' <summary>
    ''' Shared, so one value is held for all requests and users of the application. Page_Load
    ''' recomputes it right after hiding both panels, so it is True at that point.
    ''' </summary>
    Private Shared rowCanBeDbClicked As Boolean = True
    ''' <summary>
    ''' NLog logger named "DefaultPage". Stopwatch timings are written at Debug level, in seconds
    ''' with two decimals.
    ''' </summary>
    Private Log As NLog.Logger = LogManager.GetLogger("DefaultPage")

    ''' <summary>
    ''' A new page instance is created per request, so this starts False. It becomes True only when
    ''' the grid's SelectedIndexChanged handler runs during a postback; DisplayAppointments reads
    ''' it.
    ''' </summary>
    Private _GoToSelected As Boolean = False

    ''' <summary>
    ''' Load order matters: reset the panels, make sure a selected user exists, optionally switch to
    ''' another mailbox, read settings, check the parameter string, apply language, initialise on
    ''' first load, set the zone, then show the OOF state and appointments. Each redirect with True
    ''' ends the request, so no later step runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Log.Debug("default.aspx Page_Load: Start.")

        ' Each request starts with the grid enabled and only the main buttons visible.
        ' ShowWarning, the delete command or the question handler may change this later in the
        ' same request.
        gvAppointments.Enabled = True
        pnlQuestion.Visible = False
        pnlMainButtons.Visible = True
        pnlWarning.Visible = False

        rowCanBeDbClicked = Not pnlWarning.Visible AndAlso Not pnlQuestion.Visible

        ' Without a selected user, the request is sent to logon. When the query string has "aL" or
        ' "om", the whole encoded query is passed on, so "aL=x&y=1" becomes "logon.aspx?aL=x&y=1".
        If gSettings.mySelected_user Is Nothing Then
            If (Request.QueryString("aL") IsNot Nothing) Then

                Dim URL As String = String.Format("logon.aspx?{0}", Request.QueryString)
                Response.Redirect(URL, True)
            End If
            If (Request.QueryString("om") IsNot Nothing) Then
                Dim URL As String = String.Format("logon.aspx?{0}", Request.QueryString)
                Response.Redirect(URL, True)
            End If

            Response.Redirect("logon.aspx", True)
        End If

        ' Later calls in this method pass the user's Mail, so a user with an empty address is also
        ' sent back to logon.
        If String.IsNullOrEmpty(gSettings.mySelected_user.Mail) Then
            Response.Redirect("logon.aspx", True)
        End If

        ' Session("OpenOtherMailbox") carries a sAMAccountName to open. If the GAL lookup finds
        ' that user and the checks pass, the user replaces mySelected_user. The request value is
        ' cleared on every outcome except a failed lookup.
        If Session("OpenOtherMailbox") IsNot Nothing Then
            Dim selUser As OofUser = Nothing
            If Not String.IsNullOrEmpty(CType(Session("OpenOtherMailbox"), String)) Then
                selUser = gSettings.cWS.Get_GALUserBysAMAccountName(CType(Session("OpenOtherMailbox"), String))
                If selUser IsNot Nothing Then
                    Try
                        Dim selUserDisplayName As String = selUser.OurDisplayName
                        ' Users are matched by display name. Trying to open your own mailbox shows
                        ' a warning and clears the request. Return then skips the rest of
                        ' Page_Load, so no appointments are loaded on that response.
                        If gSettings.mySelected_user.OurDisplayName = selUserDisplayName Then
                            ShowWarning(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.CantSelectYourself))
                            Session("OpenOtherMailbox") = Nothing
                            Return
                        End If
                    Catch ex As Exception
                        ShowWarning(ex.Message)
                    End Try

                    Dim CanOpen As Boolean = False
                    ' When set, Session("UserShowOnlyThisGrp") is a semicolon-separated list of
                    ' group names, and the target user must be a member of one of them. A missing
                    ' or empty value means any found user may be opened.
                    If Session("UserShowOnlyThisGrp") IsNot Nothing AndAlso Not String.IsNullOrEmpty(CType(Session("UserShowOnlyThisGrp"), String)) Then


                        Dim _AllowedGroupMemberships As String() = Session("UserShowOnlyThisGrp").ToString().Split(";"c)
                        For Each _AllowedGroup As String In _AllowedGroupMemberships

                            For ii As Integer = 0 To selUser.MemberOf.Count - 1
                                Dim CN_STR As String = String.Empty
                                Dim befohle_STR As String = String.Empty
                                ' Matching ignores case. A distinguished name is reduced to its
                                ' first CN value, so "CN=Sales,OU=Groups" compares as "sales".
                                ' Entries without "cn=" are compared as they are.
                                Dim grpName As String = selUser.MemberOf(ii).ToLower()
                                If grpName.StartsWith("cn=") Then
                                    CN_STR = "cn="
                                    Dim beh As Boolean = grpName.Contains(",")
                                    grpName = grpName.Substring(CN_STR.Length)
                                    ' Keeps the text up to the first comma. If there is no comma,
                                    ' everything after "cn=" is kept.
                                    If beh Then grpName = grpName.Substring(0, grpName.IndexOf(","c))
                                End If

                                If grpName = _AllowedGroup.ToLower() Then
                                    Log.Debug(String.Format("GAL-OpenUser - User {0} found as Member of {1}.", selUser.Login, _AllowedGroup))
                                    CanOpen = True
                                    ' Exit For leaves only the loop over MemberOf. The outer loop
                                    ' still walks the remaining allowed groups, but once CanOpen
                                    ' is True it stays True.
                                    Exit For
                                End If

                            Next


                        Next
                    Else
                        CanOpen = True
                    End If

                    If CanOpen = False Then
                        ' This fixed bilingual text is shown instead of a language-table string.
                        ShowWarning("Access Denied / Zugriff verweigert")
                        Session("OpenOtherMailbox") = Nothing
                        Return
                    End If

                    ' The signed-in user is saved only the first time. Opening several mailboxes
                    ' in a row still returns to that user through rbBackToMe. While it is saved,
                    ' ClpAdmin is used below and rbBackToMe is shown.
                    If gSettings.Save_mySelectedUser Is Nothing Then
                        gSettings.Save_mySelectedUser = gSettings.mySelected_user
                    End If

                    ' From here on, every Mail-based call in this request targets the opened
                    ' mailbox.
                    gSettings.mySelected_user = selUser
                    gSettings.cWS.ewsService = Nothing
                    Session("OpenOtherMailbox") = Nothing
                    gSettings.cWS.ewsService = Nothing
                End If
            End If
        End If

        ' Both action flags are reset each time this page loads.
        gSettings.Action1Done = False
        gSettings.Action2Done = False

        ' Today is the server's local date, not a date in the chosen zone. Each day maps to its
        ' language-table entry as named.
        Select Case Today.DayOfWeek
            Case DayOfWeek.Monday
                lblTodayWeekday.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.Monday)
            Case DayOfWeek.Tuesday
                lblTodayWeekday.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.Thuesday)
            Case DayOfWeek.Wednesday
                lblTodayWeekday.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.Wednesday)
            Case DayOfWeek.Thursday
                lblTodayWeekday.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.Thursday)
            Case DayOfWeek.Friday
                lblTodayWeekday.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.Friday)
            Case DayOfWeek.Saturday
                lblTodayWeekday.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.Saturday)
            Case DayOfWeek.Sunday
                lblTodayWeekday.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.Sunday)
        End Select
        
        Dim sw2 As Stopwatch = Stopwatch.StartNew()
        gSettings.ReadSettings(Context)
        ' Elapsed milliseconds are divided by 1000, so 1250 ms logs as "1.25 seconds".
        Log.Debug($"gSettings.ReadSettings in {(sw2.Elapsed.TotalMilliseconds / 1000):0.00} seconds")

        ' A saved user means another mailbox is open; in that case the admin parameter string
        ' ClpAdmin replaces ClpUser.
        Dim _cp As OofUser = gSettings.Save_mySelectedUser
        Dim _cp_act As OofUser = gSettings.mySelected_user

        Dim CP_STR As String = String.Empty
        CP_STR = gSettings.GlobalSettings.ClpUser.Trim

        If _cp IsNot Nothing Then CP_STR = gSettings.GlobalSettings.ClpAdmin.Trim


        ' Splitting on ';' keeps empty parts, so "a;b;" yields "a", "b" and "".
        Dim CPCol As String() = CP_STR.Split(";"c)


        '3. Check parameters
        gSettings.ClpParams = New clsParam

        ' If the parameter check fails, Page_Load stops here: no language texts, zone, OOF state
        ' or appointments are set on this response.
        If Not gSettings.ClpParams.CheckCommandlineParameter(CPCol) Then
            Exit Sub
        End If

        '4. Set Language Data
        setLanguage()

        '5. Initial Load - Buttons, etc.
        If Page.IsPostBack = False Then
            ' These steps run on first load only. On postbacks the combo box keeps its posted
            ' selection, and the set-only panel keeps its last visibility.
            SwitchAdminView()
            galnetix.Services.WebFormHelperService.InitTimeZoneComboBox(CTZComboBox)
            galnetix.Services.WebFormHelperService.SetSelectedTimezoneFromUserData(CTZComboBox)
            pnlInfoSetOnly.Visible = gSettings.GlobalSettings.SetOnly
        End If

        'try to read timeZoneID
        Try
            ' If nothing is selected, the NullReferenceException is only logged. The ID is stored
            ' in the session under this key as spelled, for the rbAdmin and rbUser handlers.
            timeZoneID = CTZComboBox.SelectedItem.Value
            Session("AzureUserTimeone") = timeZoneID
        Catch ex As Exception
            Log.Error("Load Set TimezoneID: " & ex.Message)
        End Try

        'show current date
        lblTodayDay.Text = Today.Day.ToString
        ' The day and date labels use the server's Today; only the time label is converted into
        ' the chosen zone.
        lblTodayDate.Text = Today.ToShortDateString
        timeZoneToShow =
            TimeZoneInfo.FindSystemTimeZoneById(timeZoneID)
        ' The server clock goes to UTC, then into the chosen zone. For example, 12:00 UTC in "W.
        ' Europe Standard Time" during summer time shows 14:00.
        Dim localTime As DateTime =
        TimeZoneInfo.ConvertTimeFromUtc(Now.ToUniversalTime(), timeZoneToShow)
        lblTodayTime.Text = localTime.ToShortTimeString
        lblTodayTimeUTC.Text = "UTC: " & Now.ToUniversalTime.ToShortTimeString
        ' CheckCurrentState reads gSettings.Tzi to convert scheduled OOF times, so it must be set
        ' before that call below.
        gSettings.Tzi = timeZoneToShow

        '6. Set OOF state
        CheckCurrentState(gSettings.mySelected_user.Mail, False)

        '7. Show dates
        DisplayAppointments(gSettings.mySelected_user.Mail, timeZoneToShow)
        ' Runs after CheckCurrentState, which restores the OOF radio buttons' previous Enabled
        ' values. The configuration setting applied here therefore decides their final state.
        CheckControlState()

        ' The back button is visible only while another mailbox is open.
        rbBackToMe.Visible = (gSettings.Save_mySelectedUser IsNot Nothing)

        Log.Debug($"default.aspx Page_Load: End in {(sw.Elapsed.TotalMilliseconds / 1000):0.00} seconds")
    End Sub

    ''' <summary>
    ''' appSettings values are read on each call. CType accepts "True"/"False" in any case and
    ''' throws on other text. A missing key leaves the details button hidden and the state radio
    ''' buttons enabled.
    ''' </summary>
    Private Sub CheckControlState()
        If System.Configuration.ConfigurationManager.AppSettings("visibleDetailsButton") IsNot Nothing AndAlso CType(System.Configuration.ConfigurationManager.AppSettings("visibleDetailsButton"), Boolean) Then
            btnDetails.Visible = True
        Else
            btnDetails.Visible = False
        End If

        If System.Configuration.ConfigurationManager.AppSettings("disableStatePanel") IsNot Nothing AndAlso CType(System.Configuration.ConfigurationManager.AppSettings("disableStatePanel"), Boolean) Then
            rbOoFDisabled.Enabled = False
            rbOoFEnabled.Enabled = False
        Else
            rbOoFDisabled.Enabled = True
            rbOoFEnabled.Enabled = True
        End If

        btnNewSerie.Visible = gSettings.GlobalSettings.AllowRecurrenceApps

        ' If Session("isMaster") is missing, it compares as False here, so the admin and user
        ' toggles are disabled and also hidden with an inline style.
        If Not Session("isMaster") = True Then
            rbAdmin.Enabled = False
            rbAdmin.Attributes.Add("style", "display:none;")
            rbUser.Enabled = False
            rbUser.Attributes.Add("style", "display:none;")
        End If
    End Sub

    ''' <summary>
    ''' A missing session value compares as False. If the comparison throws, the exception is
    ''' swallowed and False is returned.
    ''' </summary>
    Private Function IsAdminViewEnabled() As Boolean
        Try
            If Session("AdminViewService") = True Then
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Builds the grid source in three steps: get the appointment list (cache, admin day view or
    ''' the mailbox), merge it with cached detail items, then fill a DataTable with display times
    ''' converted into timeZoneToShow and series markers added to the notes. Any exception replaces
    ''' the grid with one disabled error row.
    ''' </summary>
    Private Sub DisplayAppointments(ByVal sMailBox As String, ByVal timeZoneToShow As TimeZoneInfo)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Dim sw2 As Stopwatch = Stopwatch.StartNew()
        Log.Debug("Default.aspx DisplayAppointments: Start.")
        Try

            Dim oofList As New List(Of UserPropertiesInfo)
            gvAppointments.Enabled = True

            ' After another page flags a cancelled action, the cached list is reused once without
            ' a service call. The flag is cleared, so the next load fetches again.
            If gSettings.userCancelledAction Then
                gSettings.userCancelledAction = False
                Log.Debug("default.aspx DisplayAppointments: userCancelledAction get appointments from cache.")
                oofList = gSettings.CurrentUser_Appointments
            Else
                sw2.Restart()
                Log.Debug("default.aspx DisplayAppointments: Service_Appointments_Get start. IsAdminViewEnabled: " & IsAdminViewEnabled())
                Dim _new_oofList As New List(Of UserPropertiesInfo)

                ' The admin view asks for all appointments from now until the same time tomorrow.
                ' Otherwise only the given mailbox is queried, and that raw list is also stored in
                ' Session("AppListUser").
                If IsAdminViewEnabled() Then
                    ' get all appointments of current day in all timezones
                    Dim dtNow As DateTime = Now
                    _new_oofList = gSettings.cWS.Service_Appointments_Get_DayView(dtNow, dtNow.AddDays(1))
                Else
                    _new_oofList = gSettings.cWS.Service_Appointments_Get(sMailBox)
                    Session("AppListUser") = _new_oofList
                End If

                Log.Debug($"default.aspx DisplayAppointments: Service_Appointments_Get done - fetched {_new_oofList.Count.ToString} appointments in {(sw2.Elapsed.TotalMilliseconds / 1000):0.00} seconds.")

                If _new_oofList IsNot Nothing Then
                    sw2.Restart()

                    ' Each fetched entry is matched by ExchangeID against the cache. A cached
                    ' entry marked IsReadComplete is reused; otherwise the full item is fetched. A
                    ' failed fetch is logged with the entry's From value, and that entry is left
                    ' out.
                    For iELement As Integer = 0 To _new_oofList.Count - 1
                        Dim _app As UserPropertiesInfo
                        _app = _new_oofList(iELement)

                        Dim IsExisting As Boolean = False
                        For i_CurrApp As Integer = 0 To gSettings.CurrentUser_Appointments.Count - 1
                            If gSettings.CurrentUser_Appointments(i_CurrApp).ExchangeID = _app.ExchangeID AndAlso
                               gSettings.CurrentUser_Appointments(i_CurrApp).IsReadComplete Then
                                oofList.Add(gSettings.CurrentUser_Appointments(i_CurrApp))
                                IsExisting = True
                                Exit For
                            End If
                        Next

                        If IsExisting = False Then
                            Try
                                oofList.Add(gSettings.cWS.Service_Appointment_GetByExchangeID(_app.ExchangeID))
                            Catch ex As Exception
                                Log.Error("DisplayAppointments: " & ex.Message & _app.From)
                            End Try
                        End If
                    Next

                    ' try to reduce cost of fetching all detail
                    gSettings.CurrentUser_Appointments = oofList
                    Log.Debug($"default.aspx DisplayAppointments: Load Appointments to gSettings done in {(sw2.Elapsed.TotalMilliseconds / 1000):0.00} seconds.")
                End If
            End If

            ' Column names must match the grid columns used by ItemDataBound, SwitchAdminView,
            ' setLanguage and the ItemID lookups. The same schema is rebuilt in the Catch block
            ' below.
            Dim appoint1 As New DataTable()
            appoint1.Columns.Add(New DataColumn("notes"))
            appoint1.Columns.Add(New DataColumn("from", Type.GetType("System.DateTime")))
            appoint1.Columns.Add(New DataColumn("tfrom"))
            appoint1.Columns.Add(New DataColumn("to", Type.GetType("System.DateTime")))
            appoint1.Columns.Add(New DataColumn("tto"))
            appoint1.Columns.Add(New DataColumn("forwardInfoOnly"))
            appoint1.Columns.Add(New DataColumn("forward"))
            appoint1.Columns.Add(New DataColumn("StartDate"))
            appoint1.Columns.Add(New DataColumn("EndDate"))
            appoint1.Columns.Add(New DataColumn("account"))
            appoint1.Columns.Add(New DataColumn("timezone"))
            appoint1.Columns.Add(New DataColumn("ItemID"))

            If oofList.Count > 0 Then
                sw2.Restart()
                ' Sorting by From before numbering makes series numbers follow first appearance in
                ' time.
                oofList = oofList.OrderBy(Function(m) m.From).ToList


                ' Maps a ChangeKey to its series number. The first appointment with a key gets the
                ' next number and later ones reuse it, so keys A, B, A get the suffixes "-1",
                ' "-2", "-1".
                Dim SortedAppointmentsByChangeKey As New SortedList(Of String, clsSerialChangeKeys)

                Dim newAppointmentIndex As Integer = 0
                For i As Integer = 0 To oofList.Count - 1
                    Dim Symbol_ForAppoSerieOrMaster As String = oofList(i).Notes

                    If Not String.IsNullOrEmpty(oofList(i).ChangeKey) Then
                        If SortedAppointmentsByChangeKey.ContainsKey(oofList(i).ChangeKey) Then
                            Dim index_TheKey As Integer = SortedAppointmentsByChangeKey.IndexOfKey(oofList(i).ChangeKey)
                            Symbol_ForAppoSerieOrMaster = Symbol_ForAppoSerieOrMaster & " (" & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgSymbolForSerialAppointment) & " -" & SortedAppointmentsByChangeKey(oofList(i).ChangeKey).Index & ")"
                        Else
                            'Add new one
                            newAppointmentIndex = newAppointmentIndex + 1
                            Dim newChangeKeyItem As New clsSerialChangeKeys
                            newChangeKeyItem.ChangeKey = oofList(i).ChangeKey
                            newChangeKeyItem.Index = newAppointmentIndex

                            SortedAppointmentsByChangeKey.Add(newChangeKeyItem.ChangeKey, newChangeKeyItem)
                            Symbol_ForAppoSerieOrMaster = Symbol_ForAppoSerieOrMaster & " (" & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgSymbolForSerialAppointment) & " -" & newAppointmentIndex & ")"
                        End If
                    End If
                    ' The master suffix uses newAppointmentIndex, which is the last number handed
                    ' out, not a number looked up by key.
                    If Not String.IsNullOrEmpty(oofList(i).MasterKey) Then
                        Symbol_ForAppoSerieOrMaster = Symbol_ForAppoSerieOrMaster & " (" & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgSymbolForMasterAppointment) & " -" & newAppointmentIndex & ")"
                    End If

                    Dim _samAccountName As String = oofList(i).SAMAccountName
                    Dim _timeZone As String = oofList(i).UserTimezone

                    Dim sFromDateStr As String = oofList(i).From.ToShortDateString
                    Dim sFromTime As String = oofList(i).TFrom

                    Dim sToDateStr As String = oofList(i).To.ToShortDateString
                    Dim sToTime As String = oofList(i).TTo

                    Dim bForwardInfoOnly As Boolean = oofList(i).ForwardInfoOnly
                    Dim sForward As String = oofList(i).Forward

                    Dim sExchangeID As String = oofList(i).ExchangeID

                    ' Joins the date with the time text. A From at midnight with TFrom "08:30"
                    ' gives 08:30 on that day.
                    Dim fromDateTime As DateTime = HandleDateandTimeString(oofList(i).From, oofList(i).TFrom)
                    Dim toDateTime As DateTime = HandleDateandTimeString(oofList(i).To, oofList(i).TTo)

                    ' UserTimezone must be a known system zone ID. An unknown or missing ID
                    ' throws, and the whole list falls through to the error row in the Catch
                    ' block.
                    Dim fromUserTz As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(oofList(i).UserTimezone)
                    Dim switchDate As DateTime = oofList(i).Switchfrom

                    ' Converts only when the appointment's zone differs from the display zone:
                    ' wall time in its zone, then UTC, then the display zone. For example, 09:00
                    ' in "W. Europe Standard Time" during winter shows 08:00 in "GMT Standard
                    ' Time". When ConvertTimeToUtc rejects a value, for example because its Kind
                    ' clashes with the zone or it falls in a DST gap, the value is read as
                    ' server-local time instead.
                    If timeZoneToShow.Id <> fromUserTz.Id Then
                        Try
                            fromDateTime = TimeZoneInfo.ConvertTimeToUtc(fromDateTime, fromUserTz)
                        Catch ex As Exception
                            Log.Error("ERROR DisplayAppointments - convert timezone fromDate: " & ex.Message)
                            fromDateTime = DateTime.SpecifyKind(fromDateTime, DateTimeKind.Unspecified)
                            fromDateTime = TimeZoneInfo.ConvertTimeToUtc(fromDateTime, TimeZoneInfo.Local) 'convert to utc
                        End Try
                        fromDateTime = TimeZoneInfo.ConvertTimeFromUtc(fromDateTime, timeZoneToShow)
                        Try
                            toDateTime = TimeZoneInfo.ConvertTimeToUtc(toDateTime, fromUserTz)
                        Catch ex As Exception
                            Log.Error("ERROR DisplayAppointments - convert timezone toDate: " & ex.Message)
                            toDateTime = DateTime.SpecifyKind(toDateTime, DateTimeKind.Unspecified)
                            toDateTime = TimeZoneInfo.ConvertTimeToUtc(toDateTime, TimeZoneInfo.Local) 'convert to utc
                        End Try
                        toDateTime = TimeZoneInfo.ConvertTimeFromUtc(toDateTime, timeZoneToShow)
                        Try
                            switchDate = TimeZoneInfo.ConvertTimeToUtc(switchDate, fromUserTz) 'convert to fromUserTz
                        Catch ex As Exception
                            Log.Error("ERROR DisplayAppointments - convert timezone toDate: " & ex.Message)
                            switchDate = DateTime.SpecifyKind(switchDate, DateTimeKind.Unspecified)
                            switchDate = TimeZoneInfo.ConvertTimeToUtc(switchDate, TimeZoneInfo.Local) 'convert to utc
                        End Try
                        switchDate = TimeZoneInfo.ConvertTimeFromUtc(switchDate, timeZoneToShow)
                    End If
                    ' HTML with a small font, the switch date and the zone ID is appended to the
                    ' notes cell text.
                    Dim Timezone As String = "<font size='1'>"
                    Timezone = Timezone & "<br />" & switchDate.ToString
                    Timezone = Timezone & "<br />Zone: " & fromUserTz.Id
                    Timezone = Timezone & "</font>"

                    ' The strings are rebuilt from the converted values in the server's current
                    ' culture, replacing the original TFrom and TTo texts.
                    sFromDateStr = fromDateTime.ToShortDateString
                    sFromTime = fromDateTime.ToShortTimeString
                    Dim sToDateTimeFromDateStr As String = toDateTime.ToShortDateString
                    sToTime = toDateTime.ToShortTimeString

                    ' Parsing the culture-formatted strings back gives the StartDate and EndDate
                    ' values; seconds are lost, because short time strings have none.
                    Dim _FromDate As DateTime = DateTime.Parse(sFromDateStr & " " & sFromTime)
                    Dim _ToDate As DateTime = DateTime.Parse(sToDateTimeFromDateStr & " " & sToTime)
                    ' For out-of-office entries, a midnight start or end is blanked in both
                    ' 24-hour and 12-hour formats, so all-day entries show only dates. The
                    ' DateTime columns keep the values, and ItemDataBound treats a blank end time
                    ' as the end of that day.
                    If oofList(i).OutOfOffice Then
                        If sFromTime = "00:00" OrElse sFromTime.ToUpper = "12:00 AM" Then
                            sFromTime = ""
                        End If
                    End If

                    If oofList(i).OutOfOffice Then
                        If sToTime = "00:00" OrElse sToTime.ToUpper = "12:00 AM" Then
                            sToTime = ""
                        End If
                    End If

                    ' Values follow the column order above. ItemID receives the ExchangeID, which
                    ' grid commands and selection use as the key.
                    appoint1.Rows.Add(Symbol_ForAppoSerieOrMaster & Timezone,
                                                            fromDateTime,
                                                            sFromTime,
                                                            toDateTime,
                                                            sToTime,
                                                            bForwardInfoOnly,
                                                            sForward,
                                                            _FromDate,
                                                            _ToDate,
                                                            _samAccountName,
                                                            _timeZone,
                                                            sExchangeID)
                Next
                Log.Debug($"default.aspx DisplayAppointments: Fill data table done in {(sw2.Elapsed.TotalMilliseconds / 1000):0.00} seconds.")
            End If
            sw2.Restart()

            If appoint1.Rows.Count > 0 Then
                If _GoToSelected Then
                    If gSettings.SelectedItemID IsNot Nothing Then
                        ' The filter wraps the grid's selected value in quotes to find the row
                        ' with that ItemID.
                        Dim selTerm As String = $"ItemID = '{gvAppointments.SelectedValue}'"
                        Dim foundRow() = appoint1.Select(selTerm)
                        Dim tempDateTime As Object
                        If foundRow.Count > 0 Then
                            tempDateTime = foundRow(0).Item("StartDate")
                        End If
                    End If
                End If

                ' After rebinding, the row whose ItemID equals gSettings.SelectedItemID is marked
                ' selected again, so the selection survives a reload.
                gvAppointments.DataSource = appoint1
                gvAppointments.Rebind()
                Dim _row As Telerik.Web.UI.GridDataItem

                For Each _row In gvAppointments.Items
                    If _row.DataItem("ItemID") = gSettings.SelectedItemID Then
                        _row.Selected = True
                    End If
                Next

            Else

                ' With no rows, one placeholder row holds the localized "no appointments" text,
                ' and the grid is disabled so its commands can't act on it. ItemDataBound
                ' recognises this text and skips highlighting. The account, timezone and ItemID
                ' cells stay empty.
                Dim _timezone As String = String.Empty
                Dim _mailbox As String = String.Empty

                Dim sFromDateStr As String = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgNoAppointmensFound)

                Dim sFromTime As String = String.Empty

                Dim sToTime As String = String.Empty

                Dim bForwardInfoOnly As Boolean = False
                Dim sForward As String = String.Empty

                Dim _samAccountName As String = String.Empty

                Dim sFromDate As DateTime = Today
                Dim sToDate As DateTime = Today

                appoint1.Rows.Add(sFromDateStr,
                                                            Today,
                                                            sFromTime,
                                                            Today,
                                                            sToTime,
                                                            bForwardInfoOnly,
                                                            sForward,
                                                            sFromDate,
                                                            sToDate,
                                                            _mailbox,
                                                            _timezone,
                                                            _samAccountName)

                gvAppointments.DataSource = appoint1
                gvAppointments.DataBind()
                gvAppointments.Enabled = False

            End If

            Log.Debug($"default.aspx DisplayAppointments: Fill grid done in {(sw2.Elapsed.TotalMilliseconds / 1000):0.00} seconds.")

        Catch ex As Exception
            ' Any exception above ends up here: the same schema gets one row showing "EX: " plus
            ' the message plus the "no appointments" text, and the grid is disabled.
            Dim appoint1 As New DataTable()
            appoint1.Columns.Add(New DataColumn("notes"))
            appoint1.Columns.Add(New DataColumn("from", Type.GetType("System.DateTime")))
            appoint1.Columns.Add(New DataColumn("tfrom"))
            appoint1.Columns.Add(New DataColumn("to", Type.GetType("System.DateTime")))
            appoint1.Columns.Add(New DataColumn("tto"))
            appoint1.Columns.Add(New DataColumn("forwardInfoOnly"))
            appoint1.Columns.Add(New DataColumn("forward"))
            appoint1.Columns.Add(New DataColumn("StartDate"))
            appoint1.Columns.Add(New DataColumn("EndDate"))
            appoint1.Columns.Add(New DataColumn("account"))
            appoint1.Columns.Add(New DataColumn("timezone"))
            appoint1.Columns.Add(New DataColumn("ItemID"))

            Dim _timezone As String = String.Empty
            Dim _mailbox As String = String.Empty

            Dim sFromDateStr As String = "EX: " & ex.Message & " - " & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgNoAppointmensFound)

            Dim sFromTime As String = String.Empty

            Dim sToTime As String = String.Empty

            Dim bForwardInfoOnly As Boolean = False
            Dim sForward As String = String.Empty

            Dim _samAccountName As String = String.Empty

            Dim sFromDate As DateTime = Today
            Dim sToDate As DateTime = Today

            appoint1.Rows.Add(sFromDateStr,
                                                                 Today,
                                                                 sFromTime,
                                                                 Today,
                                                                 sToTime,
                                                                 bForwardInfoOnly,
                                                                 sForward,
                                                                 sFromDate,
                                                                 sToDate,
                                                                 _mailbox,
                                                                 _timezone,
                                                                 _samAccountName)

            gvAppointments.DataSource = appoint1
            gvAppointments.DataBind()
            gvAppointments.Enabled = False

        Finally
            Log.Debug($"default.aspx DisplayAppointments: End in {(sw.Elapsed.TotalMilliseconds / 1000):0.00} seconds")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a time string to a date. "&amp;nbsp;", which grid cells render for empty text, is
    ''' removed first. An empty time returns the date unchanged, and an exception returns the
    ''' default DateTime after logging.
    ''' </summary>
    Private Function HandleDateandTimeString(sDate As DateTime, sTime As String) As DateTime

        Try

            If Not String.IsNullOrEmpty(sTime) Then
                sTime = sTime.Replace("&nbsp;", "")
            End If

            Dim tempDate As DateTime = sDate

            If Not String.IsNullOrEmpty(sTime) Then
                Dim parsedTime As DateTime
                ' NoCurrentDateDefault parses a time-only string onto DateTime.MinValue's date, so
                ' only its TimeOfDay is added. In en-US, "2:30 PM" adds 14:30.
                If DateTime.TryParse(sTime, CultureInfo.CurrentCulture, DateTimeStyles.NoCurrentDateDefault, parsedTime) Then
                    Return tempDate.Add(parsedTime.TimeOfDay)
                End If
                ' This fallback runs when the culture parse fails. It needs "H:M" form: text
                ' without a colon makes timePart(1) throw, and the outer Catch handles that.
                Dim timePart() As String = Split(sTime, ":")

                Dim hours As Integer = CType(timePart(0), Integer)
                Dim minutes As Integer = CType(timePart(1), Integer)

                ' An overflow from adding the hours or minutes is swallowed, and the date is
                ' returned without the time.
                Try
                    tempDate = tempDate.AddHours(hours).AddMinutes(minutes)
                Catch ex As Exception

                End Try

            End If

            Return tempDate

        Catch ex As Exception
            Log.Error("HandleDateandTimeString: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Loads the mailbox's OOF settings and sets the state controls from them. On first load or
    ''' with forceReload the cached copy is dropped; otherwise Session("CurrentOofSettings") spares
    ''' postbacks from another read through UserResource.
    ''' </summary>
    Private Sub CheckCurrentState(sMailBox As String, forceReload As Boolean)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Log.Debug("default.aspx CheckCurrentState: Start.")
        Try

            ' get current OOF state
            Dim myUserResource As New UserResource(gSettings.mySelected_user)
            If forceReload OrElse Not Page.IsPostBack Then
                Session.Remove("CurrentOofSettings")
            End If
            If Session("CurrentOofSettings") Is Nothing Then
                gSettings.mySelected_user.OofSettings = myUserResource.GetOofSettings(True, gSettings.GlobalSettings)
                Session("CurrentOofSettings") = gSettings.mySelected_user.OofSettings
            Else
                gSettings.mySelected_user.OofSettings = CType(Session("CurrentOofSettings"), OutOfOffice)
            End If

            ' (re)set controls
            cbScheduled.Checked = False
            pnlScheduled.Visible = True
            pnlDateTime.Visible = False

            ' Without settings, only a warning is shown; the radio buttons and forward panel keep
            ' their current state.
            If gSettings.mySelected_user.OofSettings Is Nothing Then
                ShowWarning(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgOofsettingsNothing))
            Else

                ' display buttons
                Dim rbOoFDisabledEnable As Boolean = rbOoFDisabled.Enabled
                rbOoFDisabled.Enabled = True
                Dim rbOoFEnabledEnable As Boolean = rbOoFEnabled.Enabled
                rbOoFEnabled.Enabled = True

                ' Disabled hides the schedule panel and turns off the deactivate button. Enabled
                ' checks "out of office". Scheduled does the same and also fills and shows the
                ' start and end dates.
                If gSettings.mySelected_user.OofSettings.State = OutOfOfficeState.Disabled Then
                    btnDeactivate.Enabled = False
                    rbOoFDisabled.Checked = True
                    rbOoFEnabled.Checked = False
                    pnlScheduled.Visible = False
                ElseIf gSettings.mySelected_user.OofSettings.State = OutOfOfficeState.Enabled Then
                    btnDeactivate.Enabled = True
                    rbOoFDisabled.Checked = False
                    rbOoFEnabled.Checked = True
                ElseIf gSettings.mySelected_user.OofSettings.State = OutOfOfficeState.Scheduled Then

                    Dim sDateFrom As DateTime = gSettings.mySelected_user.OofSettings.Duration.StartTime
                    Dim sDateTo As DateTime = gSettings.mySelected_user.OofSettings.Duration.EndTime

                    ' The duration times are treated as UTC and shown in gSettings.Tzi; 07:00 UTC
                    ' shows as 08:00 in "W. Europe Standard Time" during winter. Setting Kind to
                    ' Unspecified avoids the ArgumentException the conversion throws when the
                    ' value's Kind contradicts the UTC source zone.
                    If Not gSettings.Tzi Is Nothing Then
                            'convert sDateFrom to current timeZone from UTC
                            sDateFrom = System.DateTime.SpecifyKind(sDateFrom, DateTimeKind.Unspecified)
                            sDateFrom = TimeZoneInfo.ConvertTimeBySystemTimeZoneId(sDateFrom, TimeZoneInfo.Utc.Id, gSettings.Tzi.Id)
                            'convert sDateTo to current timeZone from UTC
                            sDateTo = DateTime.SpecifyKind(sDateTo, DateTimeKind.Unspecified)
                            sDateTo = TimeZoneInfo.ConvertTimeBySystemTimeZoneId(sDateTo, TimeZoneInfo.Utc.Id, gSettings.Tzi.Id)
                    End If

                    ' The boxes get DateTime's default string form in the current culture.
                    tbStartDate.Text = sDateFrom
                    tbEndDate.Text = sDateTo

                    btnDeactivate.Enabled = True
                    rbOoFDisabled.Checked = False
                    rbOoFEnabled.Checked = True

                    cbScheduled.Checked = True
                    pnlDateTime.Visible = True
                End If

                rbOoFDisabled.Enabled = rbOoFDisabledEnable
                rbOoFEnabled.Enabled = rbOoFEnabledEnable

                ' display forward info
                Dim fwdInfo As ForwardInfo = myUserResource.GetForwardInfo()
                ' Forwarding is shown only when enabled. With deliver-and-redirect, the localized
                ' "in copy" text follows the recipient.
                If fwdInfo.Enabled Then
                    pnlForward.Visible = True
                    lblForwardInfo.Text = fwdInfo.AltRecipient
                    If fwdInfo.DeliverAndRedirect Then
                        lblForwardInfo.Text &= " " & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sInCopy)
                    End If
                Else
                    pnlForward.Visible = False
                End If
            End If

        Catch ex As Exception
            Log.Error("default.aspx CheckCurrentState: Error: " & ex.Message)
            Dim _exMessage As String = ex.Message
            ' Messages of 150 characters or more are cut to 149 characters plus "...", so a
            ' 200-character message shows as 152 characters.
            If ex.Message.Length >= 150 Then
                _exMessage = _exMessage.Substring(0, 149) & "..."
            End If
            ShowWarning("Error: " & _exMessage)
        Finally
            Log.Debug($"default.aspx CheckCurrentState: End in {(sw.Elapsed.TotalMilliseconds / 1000):0.00} seconds")
        End Try
    End Sub

    ''' <summary>
    ''' KeyValues comes as JSON-like text holding the row's data keys, and ItemID is read from it.
    ''' Edit loads the item and redirects. Delete only opens the confirmation panel;
    ''' btnQuestionClick then deletes using the SelectedItemID stored here.
    ''' </summary>
    Private Sub Grid_ItemCommand(ByVal sender As Object, ByVal e As GridCommandEventArgs) Handles gvAppointments.ItemCommand
        If TypeOf e.Item Is GridDataItem Then
            Dim Id As String = CType(JsonConvert.DeserializeObject(CType(e.Item, GridEditableItem).KeyValues)("ItemID"), String)

            If Not String.IsNullOrEmpty(Id) Then
                gSettings.SelectedItemID = Id

                Select Case e.CommandName
                    Case "EditAppointment"

                        gSettings.Item = gSettings.cWS.Service_Appointment_GetByExchangeID(gSettings.SelectedItemID)
                        gSettings.ActionMode = CloudSettings.myMode.EditData

                        ' Items with a ChangeKey or MasterKey count as series: they get a fresh
                        ' Recurrence and open the series editor. Others clear globalRecurrence and
                        ' open the single-item editor.
                        If Not String.IsNullOrEmpty(gSettings.Item.ChangeKey) Then
                            gSettings.globalRecurrence = New Recurrence
                            Response.Redirect("OofActionSerie.aspx", True)
                        ElseIf Not String.IsNullOrEmpty(gSettings.Item.MasterKey) Then
                            gSettings.globalRecurrence = New Recurrence
                            Response.Redirect("OofActionSerie.aspx", True)
                        Else
                            gSettings.globalRecurrence = Nothing
                            Response.Redirect("OofAction.aspx", True)
                        End If

                    Case "DeleteAppointment"
                        pnlMainButtons.Visible = False
                        pnlQuestion.Visible = True
                        gvAppointments.Enabled = False
                        literalQuestion.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgDeleteAppointment)
                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows the warning and hides the main buttons but does not stop processing; callers return by
    ''' themselves when needed.
    ''' </summary>
    Private Sub ShowWarning(sText As String)
        pnlWarning.Visible = True
        literalWarning.Text = sText
        pnlMainButtons.Visible = False
    End Sub

    ''' <summary>
    ''' Closing the warning only restores the panels. Nothing is reloaded.
    ''' </summary>
    Public Sub btnWarningClick(sender As Object, e As System.EventArgs) Handles btnClose.Click
        pnlWarning.Visible = False
        pnlMainButtons.Visible = True
    End Sub

    ''' <summary>
    ''' One question panel serves two questions, and Session("resetStatusInNextStep") tells them
    ''' apart. When it is unset or False, Yes confirms a delete. When it is True, Yes switches OOF
    ''' off and clears forwarding. No with the flag set clears it and reloads the page.
    ''' </summary>
    Public Sub btnQuestionClick(sender As Object, e As System.EventArgs) Handles btnYes.Click, btnNo.Click
        If sender.Equals(btnYes) Then
            Dim myUserResource As New UserResource(gSettings.mySelected_user)
            ' A missing session value compares as False, so the delete branch runs.
            If Session("resetStatusInNextStep") = True Then
                Dim rbOoFDisabledEnable As Boolean = rbOoFDisabled.Enabled
                rbOoFDisabled.Enabled = True
                rbOoFDisabled.Checked = True
                rbOoFDisabled.Enabled = rbOoFDisabledEnable
                myUserResource.ResetForwardInfo()
                gSettings.mySelected_user.OofSettings.State = OutOfOfficeState.Disabled
                myUserResource.SetOofSettings(gSettings.mySelected_user.OofSettings, gSettings.GlobalSettings)

                CheckCurrentState(gSettings.mySelected_user.Mail, True)
                Session("resetStatusInNextStep") = False
            Else

                ' The item is fetched before deleting, because its data is needed for the folder
                ' removal and for the time check afterwards.
                Dim _app As UserPropertiesInfo = gSettings.cWS.Service_Appointment_GetByExchangeID(gSettings.SelectedItemID)
                ' The public folder step needs SetPublic, a non-empty PublicFolder and an
                ' AppointmentType other than 2. Failures in either folder step are only logged,
                ' and the service delete still runs.
                If gSettings.GlobalSettings.SetPublic And (_app.AppointmentType <> 2) AndAlso gSettings.GlobalSettings.PublicFolder <> String.Empty Then
                    Try
                        myUserResource.DateKillInPublicFolder2010(_app)
                    Catch ex As Exception
                        Log.Debug("MBox 191")
                    End Try
                End If

                If gSettings.GlobalSettings.SetLocal Then
                    Try
                        myUserResource.DateKillInLocalFolder2010("", _app)
                    Catch ex As Exception
                        Log.Debug("MBox 193")
                    End Try
                End If

                gSettings.cWS.Service_Appointment_Delete(gSettings.SelectedItemID)
                ' timeZoneToShow was set by Page_Load in this same request, because Load runs
                ' before click events.
                DisplayAppointments(gSettings.mySelected_user.Mail, timeZoneToShow)

                ' If the deleted appointment is in time now and OOF is not disabled, a second
                ' question offers to switch the status back. The flag sends the next Yes to the
                ' reset branch.
                If clsCheckAppointment.CheckIf_Appointment_IsInTime_WithDateTime(_app, Now, False) AndAlso Not gSettings.mySelected_user.OofSettings Is Nothing AndAlso Not gSettings.mySelected_user.OofSettings.State = OutOfOfficeState.Disabled Then
                    literalQuestion.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.DateTodeleteIncludeCurrent)
                    pnlQuestion.Visible = True
                    pnlMainButtons.Visible = False
                    Session("resetStatusInNextStep") = True
                Else
                    Session("resetStatusInNextStep") = False
                    pnlQuestion.Visible = False
                    pnlMainButtons.Visible = True
                End If
            End If

        Else
            If CType(Session("resetStatusInNextStep"), Boolean) Then
                Session("resetStatusInNextStep") = False
                ' Redirect with False lets the rest of this request's lifecycle run before the
                ' browser reloads the page.
                Response.Redirect("Default.aspx", False)
            Else
                pnlQuestion.Visible = False
                pnlMainButtons.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' New and NewSerie start from an empty item with the matching mode, and Details clears the
    ''' item before opening the display page. Deactivate works on the appointment cache filled by
    ''' DisplayAppointments: appointments running now are shortened or deleted, then OOF is disabled
    ''' and saved, forwarding is reset and the page reloads.
    ''' </summary>
    Public Sub btnMainClick(sender As Object, e As System.EventArgs) Handles btnNew.Click, btnNewSerie.Click, btnDetails.Click, btnDeactivate.Click
        If sender.Equals(btnNew) Then
            gSettings.Item = New UserPropertiesInfo
            gSettings.ActionMode = CloudSettings.myMode.NewData
            Response.Redirect("OofAction.aspx", True)
        End If
        If sender.Equals(btnNewSerie) Then
            gSettings.Item = New UserPropertiesInfo
            gSettings.ActionMode = CloudSettings.myMode.NewSerieData
            Response.Redirect("OofActionSerie.aspx", True)
        End If
        If sender.Equals(btnDetails) Then
            gSettings.Item = Nothing
            gSettings.ActionMode = CloudSettings.myMode.Display
            Response.Redirect("OofAction3.aspx", True)
        End If
        If sender.Equals(btnDeactivate) Then
            If gSettings.mySelected_user.OofSettings Is Nothing Then
                ShowWarning(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgOofsettingsNothing))
            Else
                Dim new_oofList As New List(Of UserPropertiesInfo)
                new_oofList = gSettings.CurrentUser_Appointments

                If new_oofList Is Nothing Then
                    new_oofList = New List(Of UserPropertiesInfo)
                End If

                Dim resource As New UserResource(gSettings.mySelected_user)

                ' Each cached appointment is checked on its own. Only those that
                ' CheckIf_Appointment_IsInTime reports as running now are changed.
                For i_app As Integer = 0 To new_oofList.Count - 1
                    Dim ChangeDataForMail As Boolean = False
                    Dim info As UserPropertiesInfo = new_oofList(i_app)
                    ChangeDataForMail = CheckIf_Appointment_IsInTime(info, Now)
                    If Not ChangeDataForMail Then
                        Log.Debug($"Appointment is not in Current Timezone - Exit by CheckIfAppointmentIsInTime")
                    End If

                    If ChangeDataForMail Then
                        SetNewEnddateForAppointment(info, resource)
                    End If

                Next

                ' OOF is switched off and saved whatever SetNewEnddateForAppointment returned for
                ' the appointments.
                gSettings.mySelected_user.OofSettings.State = OutOfOfficeState.Disabled
                resource.SetOofSettings(gSettings.mySelected_user.OofSettings, gSettings.GlobalSettings)

                resource.ResetForwardInfo()

                Response.Redirect("Default.aspx", True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ends a running appointment. One starting today or later is deleted. Earlier ones are
    ''' recreated to end yesterday and the old item is deleted. Public or local folder entries are
    ''' then written for the new ID. Returns False when creation gives no ID or an exception occurs;
    ''' the exception also shows a warning.
    ''' </summary>
    Friend Function SetNewEnddateForAppointment(info As UserPropertiesInfo, resource As UserResource) As Boolean
        Try
            Dim oldExchangeID As String = info.ExchangeID

            ' An absence that starts today has no past part to keep: ending it yesterday would end
            ' it before its start, so it is only removed.
            If info.From.Date >= Today Then
                gSettings.cWS.Service_Appointment_Delete(oldExchangeID)
                Return True
            End If

            ' adapt filters
            If Not info.OutOfOffice Then
                If Not String.IsNullOrEmpty(info.TFrom) Then

                    Dim timePart() As String = Split(info.TFrom, ":")
                    Dim hours As Integer = CType(timePart(0), Integer)
                    Dim minutes As Integer = CType(timePart(1), Integer)

                    info.From = info.From.AddHours(hours).AddMinutes(minutes)

                    timePart = Split(info.TTo, ":")

                    hours = CType(timePart(0), Integer)
                    minutes = CType(timePart(1), Integer)

                    info.To = info.To.AddHours(hours).AddMinutes(minutes)
                    info.To = Today.AddDays(-1)
                End If

            Else
                info.To = Today.AddDays(-1)
            End If


            info.eMail = gSettings.mySelected_user.Mail
            ' Creation comes before deleting, so when no new ID is returned, the method exits with
            ' the old appointment still in place.
            Dim newExchangeID As String = gSettings.cWS.Service_Appointment_Create(info, gSettings.globalRecurrence)
            If String.IsNullOrEmpty(newExchangeID) Then Return False
            info.ExchangeID = newExchangeID
            gSettings.cWS.Service_Appointment_Delete(oldExchangeID)

            ' Both folder entries use the PublicText template after variable replacement, with the
            ' notes in brackets; "Away" and "Trip" give "Away [Trip]". A failure shows a localized
            ' warning, but the method still returns True.
            Dim oof As New clsOoFReplacement

            ' set Public Folder
            If gSettings.GlobalSettings.SetPublic And (info.AppointmentType <> 2) AndAlso gSettings.GlobalSettings.PublicFolder <> String.Empty Then
                Dim newMsg As String = oof.ReplaceTxTVariable(gSettings.mySelected_user, gSettings.GlobalSettings.PublicText, True, gSettings.GlobalSettings)
                Try
                    resource.DateToPublicFolder2010(info.ExchangeID, info.From, info.To, newMsg & " [" & info.Notes & "]", info.OutOfOffice, gSettings.globalRecurrence, info.UserTimezone)
                Catch ex As Exception
                    Log.Debug("MBox 183: " & ex.ToString)
                    ShowWarning(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.CouldNotSetInPublic))
                End Try
            End If

            ' set Local Folder
            If gSettings.GlobalSettings.SetLocal Then
                Dim newMsg As String = oof.ReplaceTxTVariable(gSettings.mySelected_user, gSettings.GlobalSettings.PublicText, True, gSettings.GlobalSettings)
                Try
                    resource.DateToLocalFolder2010("", info.ExchangeID, info.From, info.To, newMsg & " [" & info.Notes & "]", "", info.OutOfOffice, gSettings.globalRecurrence, info.UserTimezone)
                Catch ex As Exception
                    Log.Debug("MBox 184")
                    ShowWarning(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.CouldNotSetInPersonal))
                End Try
            End If


            Return True
        Catch ex As Exception
            ShowWarning(ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reports whether now (UtcNow) falls inside the appointment. From, To and Switchfrom are
    ''' converted to UTC from the appointment's zone, and To is extended to the end of its day. If
    ''' Switchfrom is after From, the window is Switchfrom to the end of To. Otherwise, a time
    ''' inside either Switchfrom to end or From to end counts. An unknown zone definition or an
    ''' exception gives False.
    ''' </summary>
    Private Function CheckIf_Appointment_IsInTime(info As UserPropertiesInfo, TimeValue As DateTime) As Boolean
        Try
            Dim TZ As String = info.UserTimezone
            If String.IsNullOrEmpty(TZ) Then
                ' An empty zone falls back to "W. Europe Standard Time".
                TZ = "W. Europe Standard Time"
            End If
            Log.Debug("BatchUserProcessor->CheckIf_Appointment_IsInTime GetTimezoneDefinition for: " & TZ)
            ' The zone is resolved through the service's definition, and its Id then finds the
            ' system zone; Nothing from the service returns False.
            Dim tDef As TimeZoneDefinition = gSettings.cWS.GetTimeZoneDefinitionFromId(TZ)
            If Not tDef Is Nothing Then
                Dim fromUserTz As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(tDef.Id)

                Dim fromDateUTC As DateTime
                Dim toDateUTC As DateTime
                Dim switchDateUTC As DateTime

                Try
                    ' For the server's own zone, TimeZoneInfo.Local is passed. If the conversion
                    ' throws, it is retried with the local zone. If that also fails, the variable
                    ' keeps its default value of DateTime.MinValue.
                    If fromUserTz.Id = TimeZoneInfo.Local.Id Then
                        fromDateUTC = TimeZoneInfo.ConvertTimeToUtc(info.From, TimeZoneInfo.Local)  'convert to utc
                    Else
                        fromDateUTC = TimeZoneInfo.ConvertTimeToUtc(info.From, fromUserTz) 'convert to fromUserTz
                    End If

                Catch ex As Exception
                    Try
                        Log.Debug("Warning CheckIf_Appointment_IsInTime Handle 1 Ex with TIMEZONEINFO.LOCAL")
                        fromDateUTC = TimeZoneInfo.ConvertTimeToUtc(info.From, TimeZoneInfo.Local)  'convert to utc
                    Catch ex2 As Exception
                        Log.Error("CheckIf_Appointment_IsInTime 1: EX: " & ex.Message)
                    End Try
                End Try

                Try
                    If fromUserTz.Id = TimeZoneInfo.Local.Id Then
                        toDateUTC = TimeZoneInfo.ConvertTimeToUtc(info.To, TimeZoneInfo.Local) 'convert to utc
                    Else
                        toDateUTC = TimeZoneInfo.ConvertTimeToUtc(info.To, fromUserTz) 'convert to fromUserTz
                    End If

                Catch ex As Exception
                    Try
                        Log.Debug("Warning CheckIf_Appointment_IsInTime Handle 2 Ex with TIMEZONEINFO.LOCAL")
                        toDateUTC = info.To
                        toDateUTC = TimeZoneInfo.ConvertTimeToUtc(toDateUTC, TimeZoneInfo.Local) 'convert to utc
                    Catch ex2 As Exception
                        Log.Error("CheckIf_Appointment_IsInTime 2: EX: " & ex.Message)
                    End Try
                End Try
                ' The end gets 23:59:59 added after the UTC conversion. A To at midnight in "W.
                ' Europe Standard Time" during winter is 23:00 UTC the day before, so it ends at
                ' 22:59:59 UTC on the To day.
                toDateUTC = toDateUTC.AddHours(23).AddMinutes(59)
                toDateUTC = toDateUTC.AddSeconds(59)

                Try
                    If fromUserTz.Id = TimeZoneInfo.Local.Id Then
                        switchDateUTC = TimeZoneInfo.ConvertTimeToUtc(info.Switchfrom, TimeZoneInfo.Local) 'convert to utc
                    Else
                        switchDateUTC = TimeZoneInfo.ConvertTimeToUtc(info.Switchfrom, fromUserTz) 'convert to fromUserTz
                    End If

                Catch ex As Exception
                    Try
                        Log.Debug("Warning CheckIf_Appointment_IsInTime Handle 3 Ex with TIMEZONEINFO.LOCAL")
                        switchDateUTC = TimeZoneInfo.ConvertTimeToUtc(info.Switchfrom, TimeZoneInfo.Local)
                    Catch ex2 As Exception
                        Log.Error("CheckIf_Appointment_IsInTime 3: EX: " & ex.Message)
                    End Try
                End Try

                Dim nowUtc As DateTime = DateTime.UtcNow
                Log.Debug($"CheckIf_Appointment_IsInTime TimeRight Now: {nowUtc} FROM fUTC: {fromDateUTC} TO tUTC: {toDateUTC} --- sUTC: {switchDateUTC}")

                ' For example, with From on day 1, Switchfrom on day 2 and To on day 3, a time on
                ' day 1 is outside and a time on day 2 is inside. When Switchfrom is at or before
                ' From, any time from the earlier of the two up to the end of To counts.
                If switchDateUTC > fromDateUTC Then
                    If nowUtc < switchDateUTC Then Return False
                    If nowUtc > toDateUTC Then Return False
                    Return True
                Else
                    If nowUtc >= switchDateUTC AndAlso nowUtc <= toDateUTC Then
                        Return True
                    Else
                        If nowUtc < fromDateUTC Then Return False
                        If nowUtc > toDateUTC Then Return False
                        Return True
                    End If
                End If
            Else
                Log.Error("CheckIf_Appointment_IsInTime: nothing")
                Return False
            End If
        Catch ex As Exception
            Log.Error("CheckIf_Appointment_IsInTime: EX: " & ex.Message)
        End Try
    End Function

    Private Sub getSelectedItem()
        ' With two operands, If returns String.Empty when the grid has no selected value.
        gSettings.SelectedItemID = If(gvAppointments.SelectedValue, String.Empty)
    End Sub

    ''' <summary>
    ''' Page method for client script with session access. It loads the appointment into
    ''' gSettings.Item, sets ActionMode and recurrence, and returns text for the caller: a page name
    ''' for EditItem and for SetGroup on single items, otherwise a German message with the ID. The
    ''' mode match ignores case, and an unknown mode returns Nothing.
    ''' </summary>
    <System.Web.Services.WebMethod(EnableSession:=True)>
    Public Shared Function showPreview(ByVal exchangeId As String, ByVal sMode As String) As String
        Select Case sMode.ToLower()
            Case "DisplayPreview".ToLower()
                gSettings.Item = gSettings.cWS.Service_Appointment_GetByExchangeID(exchangeId)
                gSettings.ActionMode = CloudSettings.myMode.DisplayPreview

                ' As in the grid edit command, a ChangeKey or MasterKey marks a series, which gets
                ' a fresh Recurrence; other items clear globalRecurrence.
                If Not String.IsNullOrEmpty(gSettings.Item.ChangeKey) Then
                    gSettings.globalRecurrence = New Recurrence
                ElseIf Not String.IsNullOrEmpty(gSettings.Item.MasterKey) Then
                    gSettings.globalRecurrence = New Recurrence
                Else
                    gSettings.globalRecurrence = Nothing
                End If
                Return "Geklickt wurde das Element mit der ID: " & exchangeId & " URL: oofaction3.aspx"
            Case "SetDate".ToLower()
                gSettings.Item = gSettings.cWS.Service_Appointment_GetByExchangeID(exchangeId)
                gSettings.ActionMode = CloudSettings.myMode.SetData

                If Not String.IsNullOrEmpty(gSettings.Item.ChangeKey) Then
                    gSettings.globalRecurrence = New Recurrence
                ElseIf Not String.IsNullOrEmpty(gSettings.Item.MasterKey) Then
                    gSettings.globalRecurrence = New Recurrence
                Else
                    gSettings.globalRecurrence = Nothing
                End If
                Return "Geklickt wurde das Element mit der ID: " & exchangeId & " URL: oofaction3.aspx"
            Case "SetGroup".ToLower()
                gSettings.Item = gSettings.cWS.Service_Appointment_GetByExchangeID(exchangeId)
                gSettings.ActionMode = CloudSettings.myMode.SetGroup

                ' Groups can be set only for single appointments. For series, globalRecurrence is
                ' left as it was and the message text is returned.
                If String.IsNullOrEmpty(gSettings.Item.ChangeKey) AndAlso String.IsNullOrEmpty(gSettings.Item.MasterKey) Then
                    gSettings.globalRecurrence = Nothing
                    Return "OofActionGroup.aspx"
                Else
                    Return "Geklickt wurde das Element mit der ID: " & exchangeId & " URL: oofaction3.aspx"
                End If

            Case "EditItem".ToLower()
                gSettings.Item = gSettings.cWS.Service_Appointment_GetByExchangeID(exchangeId)
                gSettings.ActionMode = CloudSettings.myMode.EditData

                If Not String.IsNullOrEmpty(gSettings.Item.ChangeKey) Then
                    gSettings.globalRecurrence = New Recurrence
                    Return "OofActionSerie.aspx"
                ElseIf Not String.IsNullOrEmpty(gSettings.Item.MasterKey) Then
                    gSettings.globalRecurrence = New Recurrence
                    Return "OofActionSerie.aspx"
                Else
                    gSettings.globalRecurrence = Nothing
                    Return "oofaction.aspx"
                End If

        End Select
    End Function

    ''' <summary>
    ''' The selected row's value goes to gSettings.SelectedItemID, and the flag tells
    ''' DisplayAppointments in this request that a selection was made.
    ''' </summary>
    Protected Sub gvAppointments_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gvAppointments.SelectedIndexChanged
        _GoToSelected = True
        gSettings.SelectedItemID = gvAppointments.SelectedValue
    End Sub

    ''' <summary>
    ''' Only reads the value. Page_Load, which runs before change events, has already taken the
    ''' selected zone from the combo box.
    ''' </summary>
    Private Sub CTZComboBox_SelectedIndexChanged(sender As Object, e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles CTZComboBox.SelectedIndexChanged
        Dim _changedevice As String = CTZComboBox.SelectedItem.Value
    End Sub
    ''' <summary>
    ''' Turns on the admin view in the session and shows the day view in the zone Page_Load stored.
    ''' Page_Load already bound the normal list earlier in this request, so the grid is bound twice.
    ''' </summary>
    Private Sub rbAdmin_Click(sender As Object, e As EventArgs) Handles rbAdmin.Click
        Session("AdminViewService") = True
        SwitchAdminView()
        timeZoneToShow = TimeZoneInfo.FindSystemTimeZoneById(CType(Session("AzureUserTimeone"), String))
        DisplayAppointments(gSettings.mySelected_user.Mail, timeZoneToShow)
    End Sub

    ''' <summary>
    ''' SwitchAdminView is not called here; gvAppointments_PreRender runs it after this handler, so
    ''' the columns follow the new session value.
    ''' </summary>
    Private Sub rbUser_Click(sender As Object, e As EventArgs) Handles rbUser.Click
        Session("AdminViewService") = False
        timeZoneToShow = TimeZoneInfo.FindSystemTimeZoneById(CType(Session("AzureUserTimeone"), String))
        DisplayAppointments(gSettings.mySelected_user.Mail, timeZoneToShow)
    End Sub

    ''' <summary>
    ''' Hour jumps to the next full hour, so 10:05 and 10:55 both give 11:00. Other values round
    ''' minutes to the nearest multiple, with the half rounding up: with 15, 10:22 gives 10:15
    ''' (remainder 7 &lt; 7.5) and 10:23 gives 10:30. Seconds are cleared only when rounding
    ''' happened, and milliseconds are kept.
    ''' </summary>
    Public Shared Function RoundTime(source As DateTime, type As RoundType) As DateTime
        Dim _value As DateTime = source
        Dim _roundBy As Integer = Convert.ToInt32(type)
        If type = RoundType.Hour Then
            ' DateSerial gives midnight of that date, so 23:10 becomes 00:00 on the next day.
            _value = DateSerial(source.Year, source.Month, source.Day).AddHours(source.Hour + 1)
        Else
            Dim remainder As Integer
            Math.DivRem(source.Minute, _roundBy, remainder)
            If remainder > 0 Then
                If remainder >= _roundBy / 2 Then
                    '' Round up.
                    _value = source.AddMinutes(_roundBy - remainder)
                Else
                    '' Round down.
                    _value = source.AddMinutes(remainder * -1)
                End If

                ' Reset seconds.
                _value = _value.AddSeconds(source.Second * -1)
            End If
        End If
        Return _value
    End Function

    ''' <summary>
    ''' True when CompareDate lies strictly between the two dates, or equals either end when
    ''' StartEnd_involved is set. If the start is after the end, the error is logged and False is
    ''' returned; equal start and end count as a valid range.
    ''' </summary>
    Public Function Day_between_days(ByVal StartDate As DateTime,
                                   ByVal EndDate As DateTime,
                                   ByVal CompareDate As DateTime,
                                   ByVal StartEnd_involved As Boolean) As Boolean

        Dim CompareDate_StartDateCompare As Integer = DateTime.Compare(StartDate, CompareDate)
        Dim CompareDate_EndDateCompare As Integer = DateTime.Compare(EndDate, CompareDate)
        Dim StartDateCompare_EndDateCompare As Integer = DateTime.Compare(StartDate, EndDate)

        If StartDateCompare_EndDateCompare <= 0 Then
            If (CompareDate_EndDateCompare = 0 And StartEnd_involved = True) Or (CompareDate_StartDateCompare = 0 And StartEnd_involved = True) Then
                Return True
            ElseIf (CompareDate_StartDateCompare < 0 And CompareDate_EndDateCompare > 0) Then
                Return True
            Else
                Return False
            End If
        Else
            Log.Error("default.aspx Day_between_days: Error: The start date is after the end date")
            Return False
        End If
    End Function

    ''' <summary>
    ''' Highlights rows that contain the next full hour in dark green. It runs whenever the session
    ''' key exists, including after rbUser set it to False, and skips the placeholder row by its
    ''' text. Cell texts are parsed back with the current culture.
    ''' </summary>
    Private Sub gvAppointments_ItemDataBound(sender As Object, e As GridItemEventArgs) Handles gvAppointments.ItemDataBound
        If Session("AdminViewService") IsNot Nothing Then
            If TypeOf e.Item Is GridDataItem Then
                Dim dataItemm As GridDataItem = DirectCast(e.Item, GridDataItem)

                Dim celltFrom As TableCell = dataItemm("from")
                Dim celltTFrom As TableCell = dataItemm("tfrom")
                Dim celltToNormal As TableCell = dataItemm("to")
                Dim celltTto As TableCell = dataItemm("tto")

                If Not dataItemm("notes").Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgNoAppointmensFound) Then

                    Dim iAppointmentFromDateTime As DateTime = HandleDateandTimeString(CType(celltFrom.Text, DateTime), celltTFrom.Text)

                    Dim cellToText As String = celltToNormal.Text
                    ' An empty end-date cell, rendered as "&nbsp;", falls back to the start date.
                    If String.IsNullOrEmpty(cellToText.Replace("&nbsp;", "")) Then
                        cellToText = celltFrom.Text
                    End If
                    Dim iAppointmentToDateTime As DateTime = HandleDateandTimeString(CType(cellToText, DateTime), celltTto.Text)
                    ' A blank end time, as for all-day OOF entries, moves the end one day later so
                    ' the whole last day counts.
                    If String.IsNullOrEmpty(celltTto.Text.Replace("&nbsp;", "")) Then
                        iAppointmentToDateTime = iAppointmentToDateTime.AddDays(1)
                    End If
                    ' At 10:05, iNow is 11:00: an entry ending at 10:30 is not highlighted, but
                    ' one starting at 11:00 is, because the ends are included.
                    Dim iNow As DateTime = RoundTime(Now, RoundType.Hour)

                    ' A zero-length span is widened to one day, so a one-day entry with equal
                    ' start and end can still match.
                    If DateTime.Compare(iAppointmentFromDateTime, iAppointmentToDateTime) = 0 Then
                        iAppointmentToDateTime = iAppointmentToDateTime.AddDays(1)
                    End If

                    If Day_between_days(iAppointmentFromDateTime, iAppointmentToDateTime, iNow, True) Then
                        dataItemm.BackColor = System.Drawing.Color.DarkGreen
                        dataItemm.ForeColor = System.Drawing.Color.White
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Values are the minutes RoundTime rounds to; Hour takes its own path there.
    ''' </summary>
    Public Enum RoundType
        Hour = 60
        HalfHour = 30
        QuaterHour = 15
    End Enum

    ''' <summary>
    ''' PreRender runs after all event handlers, so the column visibility reflects the final
    ''' Session("AdminViewService") of this request.
    ''' </summary>
    Private Sub gvAppointments_PreRender(sender As Object, e As EventArgs) Handles gvAppointments.PreRender
        SwitchAdminView()
    End Sub

    ''' <summary>
    ''' The admin view shows the account and timezone columns, hides edit and delete, disables the
    ''' user buttons and offers the switch back to the user view. The user view does the opposite.
    ''' </summary>
    Private Sub SwitchAdminView()
        gvAppointments.MasterTableView.GetColumn("account").Visible = IsAdminViewEnabled()
        gvAppointments.MasterTableView.GetColumn("timezone").Visible = IsAdminViewEnabled()

        If IsAdminViewEnabled() Then
            CType(gvAppointments.MasterTableView.GetColumn("MyGridEditCommandColumn"), GridButtonColumn).Visible = False
            CType(gvAppointments.MasterTableView.GetColumn("MyGridDeleteCommandColumn"), GridButtonColumn).Visible = False
            pnlUserButtons.Enabled = False
            rbAdmin.Visible = False
            rbUser.Visible = True
        Else
            CType(gvAppointments.MasterTableView.GetColumn("MyGridEditCommandColumn"), GridButtonColumn).Visible = True
            CType(gvAppointments.MasterTableView.GetColumn("MyGridDeleteCommandColumn"), GridButtonColumn).Visible = True
            pnlUserButtons.Enabled = True
            rbAdmin.Visible = True
            rbUser.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Replaces any earlier sort with the clicked column and its new order, so the grid sorts by
    ''' one column at a time.
    ''' </summary>
    Public Sub gvAppointments_SortCommand(sender As Object, e As Telerik.Web.UI.GridSortCommandEventArgs) Handles gvAppointments.SortCommand
        Dim _expressionSort As GridSortExpression = New GridSortExpression()
        _expressionSort.FieldName = CType(e.CommandArgument, String)
        _expressionSort.SortOrder = e.NewSortOrder
        gvAppointments.MasterTableView.SortExpressions.Clear()
        gvAppointments.MasterTableView.SortExpressions.AddSortExpression(_expressionSort)
        gvAppointments.Rebind()
    End Sub

    ''' <summary>
    ''' Restores the user saved when another mailbox was opened and clears the saved copy, so the
    ''' back button is hidden after the reload.
    ''' </summary>
    Private Sub rbBackToMe_Click(sender As Object, e As EventArgs) Handles rbBackToMe.Click
        If gSettings.Save_mySelectedUser IsNot Nothing Then
            gSettings.mySelected_user = gSettings.Save_mySelectedUser
            gSettings.Save_mySelectedUser = Nothing
            Response.Redirect("Default.aspx", True)
        End If
    End Sub

    ''' <summary>
    ''' Sets localized texts from clr(gSettings.UserLanguage) on every load, including postbacks.
    ''' The button captions are Literal controls inside the buttons, found by ID. The context menu
    ''' needs at least three items, in this order.
    ''' </summary>
    Protected Sub setLanguage()
        Log.Debug("default.aspx setLanguage: Start.")
        rbBackToMe.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sBackToMe)

        lblTimezone1.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sYourTimezone)

        rbOoFDisabled.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sInOffice)
        rbOoFEnabled.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sOutofOffice)
        cbScheduled.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sScheduled)
        lblFrom.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sFromlbl)
        lblTo.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sTo)

        lblForward.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sForward)

        CType(bnCloseSetOnlyInfo.FindControl("lblCloseSetOnly"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sClose)
        ' The English text is the default. Only languages starting with "de" replace it, in
        ' setLanguage's closing lines; other non-English languages keep the English text.
        literalInfoSetOnly.Text = "Settings are 'just set Appointments' active. They will not disabled by automatic. <br />Change this in Options - Calendar or set your Out-of-Office state with this Software."

        CType(btnClose.FindControl("lblClose"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sClose)
        CType(btnYes.FindControl("lblYes"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sYes)
        CType(btnNo.FindControl("lblNo"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sNo)

        CType(btnDetails.FindControl("lblDetails"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDetails)
        ' The deactivate button carries the same "in office" caption as the disabled-state radio
        ' button.
        CType(btnDeactivate.FindControl("lblDeactivate"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sInOffice)
        CType(btnNew.FindControl("lblNew"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sNew)
        CType(btnNewSerie.FindControl("lblNewSerie"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sNewSerie)

        gvAppointments.MasterTableView.NoMasterRecordsText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sNoRecordToDisplay)

        'GridheaderText
        gvAppointments.MasterTableView.GetColumnSafe("Notes").HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSubject)
        gvAppointments.MasterTableView.GetColumnSafe("from").HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sStartDate)
        gvAppointments.MasterTableView.GetColumnSafe("tfrom").HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sfromHeader)
        gvAppointments.MasterTableView.GetColumnSafe("to").HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sEndDate)
        gvAppointments.MasterTableView.GetColumnSafe("tto").HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sToHeader)
        gvAppointments.MasterTableView.GetColumnSafe("forwardInfoOnly").HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sInfo)
        gvAppointments.MasterTableView.GetColumnSafe("forward").HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sForwardHeader)

        CType(gvAppointments.MasterTableView.GetColumn("MyGridEditCommandColumn"), GridButtonColumn).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sEdit)
        CType(gvAppointments.MasterTableView.GetColumn("MyGridDeleteCommandColumn"), GridButtonColumn).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDelete)

        'Context Menu
        ContextMenu.Items(0).Text = "<i class='fa fa-eye'></i> " & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sShowOOFMessage)
        ContextMenu.Items(1).Text = "<i class='fa fa-power-off'></i> " & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSetOOFwithselectedAppointment)
        ContextMenu.Items(2).Text = "<i class='fa fa-edit'></i> " & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sEdit)

        ' The page title is the server's machine name.
        Page.Title = My.Computer.Name
        If gSettings.UserLanguage.ToLower.StartsWith("en") = False Then
            If gSettings.UserLanguage.ToLower.StartsWith("de") Then
                literalInfoSetOnly.Text = "In den Einstellungen ist 'Termine nur setzen' aktiv. Diese werden nicht automatisch auf Anwesend geändert. <br />Ändern Sie dies in den Optionen - Kalender oder setzen Sie den Status nach Rückkehr hier wieder zurück."
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hides the set-only info for this response; Page_Load sets its visibility only on first load.
    ''' </summary>
    Private Sub bnCloseSetOnlyInfo_Click(sender As Object, e As EventArgs) Handles bnCloseSetOnlyInfo.Click
        pnlInfoSetOnly.Visible = False
    End Sub


End Class
