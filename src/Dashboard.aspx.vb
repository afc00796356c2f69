' Shows today's date labels and a Telerik grid of the day's appointments, with each start and end
' shown in a time zone the user picks. Page_Load checks the logon, sets up the time zone combo box
' on first load, keeps the chosen zone id in session, and then calls FillOofGrid. FillOofGrid
' caches the appointment list in session, builds each start and end through
' HandleDateAndTimeString and TimeZoneInfo, and binds a DataTable to the grid. Changing the combo
' box stores the new zone and refills the grid. SetLanguage sets the header texts and grid
' culture.
Imports NLog
Imports System.Globalization
Imports galnetix.Services
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Public Class DashboardPage
    Inherits BasePage

    ''' <summary>
    ''' Named logger shared by every method on the page for its Debug and Error entries.
    ''' </summary>
    Dim Log As Logger = LogManager.GetLogger("DashboardPage")

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Log.Debug("Dashboard.aspx Page_Load: Start.")
        ' FillOofGrid disables the grid when there are no rows, so each request turns it back on
        ' before refilling it.
        gvAppointments.Enabled = True

        ' Hide question and warning panels
        pnlQuestion.Visible = False
        ' These panels start hidden on each request, so a warning stays visible only if
        ' ShowWarning runs again during the same request.
        pnlWarning.Visible = False

        ' Check if LogonComplete
        If gSettings.mySelected_user Is Nothing OrElse String.IsNullOrEmpty(gSettings.mySelected_user.Mail) Then
            ' Passing True ends the response here, so nothing below runs for a user who has not
            ' completed logon.
            Response.Redirect("logon.aspx", True)
        End If

        ' Set actual dateTime
        lblTodayDay.Text = Today.Day.ToString()
        lblTodayDate.Text = Today.ToShortDateString()
        lblTodayTime.Text = Now.ToShortTimeString

        ' Each weekday maps to its own language string, so the label follows the user's language
        ' and not the server culture.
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

        ' The combo box is only set up on first load because its items and selection carry over
        ' between post-backs.
        If Not IsPostBack Then
            ' Initialize Timezone ComboBox and set selection from stored data
            WebFormHelperService.InitTimeZoneComboBox(CTZComboBox)
            WebFormHelperService.SetSelectedTimezoneFromUserData(CTZComboBox)
            ' An existing session zone is kept, so a zone chosen earlier in the session is not
            ' replaced by the stored user data.
            If String.IsNullOrEmpty(CType(Session("AzureUserTimeone"), String)) Then
                If CTZComboBox.SelectedIndex < 0 Then
                    ' A negative SelectedIndex means no item was selected, so the page falls back
                    ' to DefaultTimezoneIdInAzure.
                    Session("AzureUserTimeone") = DefaultTimezoneIdInAzure
                Else
                    Session("AzureUserTimeone") = CTZComboBox.SelectedValue
                End If
            End If
        End If

        ' Settings are read before ClpUser is used on the next line.
        gSettings.ReadSettings(Context)

        Dim sCommandLineArgs As String = gSettings.GlobalSettings.ClpUser.Trim()
        If Not String.IsNullOrEmpty(sCommandLineArgs) Then
            Dim apa() As String = sCommandLineArgs.Split(";"c)
            ' If the ';'-separated parameters fail the check, the page returns early, so neither
            ' the grid fill nor SetLanguage runs.
            If Not gSettings.ClpParams.CheckCommandlineParameter(apa) Then Return
        End If

        ' Fill Dashboard with Appointments for EXT_Today
        FillOofGrid(CType(Session("AzureUserTimeone"), String), Not IsPostBack)

        If Not Me.Session("isMaster") Is Nothing Then
        Else
            ' Sets a default of False only when the session has no value yet; an existing value is
            ' kept.
            Session("isMaster") = False
        End If

        SetLanguage()
        Log.Debug("Dashboard.aspx Page_Load: End.")

    End Sub

    ''' <summary>
    ''' Builds one DataTable row per appointment, sorted by start. The timeZoneId is the target zone
    ''' for the shown times, and forceReload fetches the list again even when it is already cached
    ''' in session.
    ''' </summary>
    Private Sub FillOofGrid(ByVal timeZoneId As String, Optional ByVal forceReload As Boolean = False)

        Dim Dashboard_Appointments As List(Of UserPropertiesInfo)
        Dim dNow As DateTime = Now

        ' The list is cached per session for post-backs and fetched again when missing or when
        ' forceReload is passed (on opening the page).
        If Session("Dashboard_Appointments") Is Nothing OrElse forceReload Then
            ' Today is passed as both the start and end of the range, so one day is fetched.
            Session("Dashboard_Appointments") = gSettings.cWS.Service_Appointments_Get_DayView(Today, Today)
        End If

        Dashboard_Appointments = CType(Session("Dashboard_Appointments"), List(Of UserPropertiesInfo))

        Dim dataTable As New DataTable
        dataTable.Columns.Add(New DataColumn("name"))
        dataTable.Columns.Add(New DataColumn("from", Type.GetType("System.DateTime")))
        dataTable.Columns.Add(New DataColumn("tfrom"))
        dataTable.Columns.Add(New DataColumn("to"))
        dataTable.Columns.Add(New DataColumn("tto"))
        dataTable.Columns.Add(New DataColumn("timezone"))

        ' Filter: Order List by Startdate
        Dim lMyDashboard_Appointment As New List(Of UserPropertiesInfo)()
        ' The same list is also stored in gSettings.CurrentUser_Appointments.
        gSettings.CurrentUser_Appointments = Dashboard_Appointments
        lMyDashboard_Appointment = Dashboard_Appointments

        lMyDashboard_Appointment = lMyDashboard_Appointment.OrderBy(Function(m) m.From).ToList

        Dim dkSerialAppointments As New SortedList(Of String, clsSerialChangeKeys)
        Dim iSerialRowCount As Integer = 0

        For i As Integer = 0 To lMyDashboard_Appointment.Count - 1

            Dim sUser As String = lMyDashboard_Appointment(i).SAMAccountName

            ' Add suffix if Appointment is serial
            If Not String.IsNullOrEmpty(lMyDashboard_Appointment(i).ChangeKey) Then
                If dkSerialAppointments.ContainsKey(lMyDashboard_Appointment(i).ChangeKey) Then
                    Dim iIndex = dkSerialAppointments.IndexOfKey(lMyDashboard_Appointment(i).ChangeKey)
                    Dim dkSerialChangeKey = dkSerialAppointments(lMyDashboard_Appointment(i).ChangeKey)
                    sUser &= " (" & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgSymbolForSerialAppointment) & " -" & dkSerialChangeKey.Index & ")"
                Else
                    iSerialRowCount += 1
                    Dim dkSerialChangeKey As New clsSerialChangeKeys
                    dkSerialChangeKey.ChangeKey = lMyDashboard_Appointment(i).ChangeKey
                    dkSerialChangeKey.Index = iSerialRowCount
                    dkSerialAppointments.Add(dkSerialChangeKey.ChangeKey, dkSerialChangeKey)
                    sUser &= " (" & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgSymbolForSerialAppointment) & " -" & iSerialRowCount & ")"
                End If
            End If

            If Not String.IsNullOrEmpty(lMyDashboard_Appointment(i).MasterKey) Then
                sUser &= " (" & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgSymbolForMasterAppointment) & " -" & iSerialRowCount & ")"
            End If

            Dim sSAMName As String = lMyDashboard_Appointment(i).SAMAccountName
            Dim sTimezone As String = lMyDashboard_Appointment(i).UserTimezone
            Dim Id As String = lMyDashboard_Appointment(i).ExchangeID
            Dim dFromDate = lMyDashboard_Appointment(i).From.ToShortDateString()
            Dim dFromTime As String = lMyDashboard_Appointment(i).TFrom
            Dim dToDate = lMyDashboard_Appointment(i).To.ToShortDateString()
            Dim dToTime As String = lMyDashboard_Appointment(i).TTo

            ' Convert appointment date/time to selected timezone
            If String.IsNullOrEmpty(timeZoneId) Then
                timeZoneId = TimeZoneInfo.Local.Id
            End If

            ' Each stored date is joined with its time text, for example a From date with TFrom
            ' "9:30" gives that date at 09:30.
            Dim fromDt As DateTime = HandleDateAndTimeString(lMyDashboard_Appointment(i).From, lMyDashboard_Appointment(i).TFrom)
            Dim toDt As DateTime = HandleDateAndTimeString(lMyDashboard_Appointment(i).To, lMyDashboard_Appointment(i).TTo)

            ' Times are converted only when the appointment's zone differs from the target. For
            ' example, 09:30 in "W. Europe Standard Time" in winter becomes 08:30 in "UTC".
            ' FindSystemTimeZoneById throws for an unknown id, and that exception is not caught in
            ' this method.
            If timeZoneId <> lMyDashboard_Appointment(i).UserTimezone Then
                Dim sourceTz As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(lMyDashboard_Appointment(i).UserTimezone)
                Dim targetTz As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(timeZoneId)
                If sourceTz.DisplayName <> targetTz.DisplayName Then
                    fromDt = TimeZoneInfo.ConvertTime(fromDt, sourceTz, targetTz)
                    toDt = TimeZoneInfo.ConvertTime(toDt, sourceTz, targetTz)
                End If
            End If
            ' The date and time strings are rebuilt from the converted values, so they follow the
            ' current culture's short formats.
            dFromDate = fromDt.ToShortDateString()
            dFromTime = fromDt.ToShortTimeString()
            dToDate = toDt.ToShortDateString()
            dToTime = toDt.ToShortTimeString()

            Dim dFromDateTime As Date = Date.Parse(dFromDate & " " & dFromTime)
            Dim dToDateTime As Date = Date.Parse(dToDate & " " & dToTime)

            ' For out-of-office entries, a midnight time is blanked, so whole-day absences show
            ' dates without a time. This only matches when the short time format prints "00:00".
            If lMyDashboard_Appointment(i).OutOfOffice AndAlso dFromTime = "00:00" Then dFromTime = ""
            If lMyDashboard_Appointment(i).OutOfOffice AndAlso dToTime = "00:00" Then dToTime = ""

            Dim myDate As Date = Date.Parse(dFromDate)
            ' If a row cannot be added, its message goes to the warning panel and the loop goes on
            ' with the next appointment.
            Try
                dataTable.Rows.Add(sSAMName, myDate, dFromTime, dToDate, dToTime, sTimezone)
            Catch ex As Exception
                ShowWarning(sSAMName & " - " & dFromDate & " - Exception: " & ex.Message)
            End Try

        Next

        ' A non-empty table is bound with Rebind. An empty table is bound once and the grid is
        ' disabled, so the grid shows its NoMasterRecordsText.
        If dataTable.Rows.Count > 0 Then

            gvAppointments.DataSource = dataTable
            gvAppointments.Rebind()

        Else

            gvAppointments.DataSource = dataTable
            gvAppointments.DataBind()
            gvAppointments.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' The text is replaced rather than appended, so after several failures only the last message
    ''' is shown.
    ''' </summary>
    Private Sub ShowWarning(ByVal sText As String)

        pnlWarning.Visible = True
        literalWarning.Text = sText

    End Sub

    Sub btnWarningClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        pnlWarning.Visible = False
    End Sub

    ''' <summary>
    ''' Returns sDate with its time taken from sTime; on empty or unreadable time text the date
    ''' comes back unchanged.
    ''' </summary>
    Private Function HandleDateAndTimeString(ByVal sDate As DateTime, ByVal sTime As String) As DateTime

        ' Kind is set to Unspecified so TimeZoneInfo.ConvertTime accepts the value as a time in
        ' whatever source zone it is given; a Local or Utc kind that does not match the source
        ' zone makes ConvertTime throw.
        Dim changedDtm As DateTime = DateTime.SpecifyKind(sDate, DateTimeKind.Unspecified)

        Try
            ' Empty grid cells render as "&nbsp;", so it is stripped before the empty test.
            sTime = sTime.Replace("&nbsp;", "")
            If Not String.IsNullOrEmpty(sTime) Then
                ' "9:30" sets 9 hours and 30 minutes on the date. Text without a colon, or with
                ' non-numeric parts, throws and is logged, and the date comes back unchanged.
                Dim timeParts() As String = Split(sTime, ":")
                Dim hours As Integer = CInt(timeParts(0))
                Dim minutes As Integer = CInt(timeParts(1))
                ' The hours and minutes are added to midnight, so an hour value such as 25 rolls
                ' over into the next day.
                changedDtm = changedDtm.Date.AddHours(hours).AddMinutes(minutes)
            End If
        Catch ex As Exception
            Log.Error("HandleDateAndTimeString: " & ex.ToString)
        End Try

        Return changedDtm

    End Function

    Protected Sub SetLanguage()

        Log.Debug("Dashboard.aspx setLanguage: Start.")

        lblTimezone1.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sYourTimezone)

        ' en-US is the default grid culture; only languages starting with "de" switch to de-DE
        ' below, and all other languages keep en-US.
        Dim oCultureInfo As CultureInfo = CultureInfo.CreateSpecificCulture("en-US")
        gvAppointments.Culture = oCultureInfo

        gvAppointments.MasterTableView.NoMasterRecordsText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sNoRecordToDisplay)
        ' Header texts are set by column position, so reordering the grid columns in the markup
        ' changes which header gets which text.
        gvAppointments.Columns(1).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sUser)
        gvAppointments.Columns(2).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sStartDate)
        gvAppointments.Columns(3).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sfromHeader)
        gvAppointments.Columns(4).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sEndDate)
        gvAppointments.Columns(5).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sTo)
        gvAppointments.Columns(6).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sTimezone)

        If Not gSettings.UserLanguage.ToLower.StartsWith("en") Then
            If gSettings.UserLanguage.ToLower.StartsWith("de") Then
                oCultureInfo = CultureInfo.CreateSpecificCulture("de-DE")
                gvAppointments.Culture = oCultureInfo
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stores the picked zone so that later post-backs and the Page_Load fill use it, then refills
    ''' the grid from the session cache without fetching it again.
    ''' </summary>
    Private Sub CTZComboBox_SelectedIndexChanged(sender As Object, e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles CTZComboBox.SelectedIndexChanged
        Dim selectedTimezoneId As String = CTZComboBox.SelectedItem.Value
        Session("AzureUserTimeone") = selectedTimezoneId
        FillOofGrid(selectedTimezoneId)
    End Sub

    Private Sub gvAppointments_ItemDataBound(sender As Object, e As Telerik.Web.UI.GridItemEventArgs) Handles gvAppointments.ItemDataBound

        ' Runs only when the session has an AdminViewService entry and only for data rows, not for
        ' header or footer items.
        If Me.Session("AdminViewService") IsNot Nothing Then

            If TypeOf e.Item Is GridDataItem Then

                Dim dataItem As GridDataItem = DirectCast(e.Item, GridDataItem)
                Dim fromDate As TableCell = dataItem("from")
                Dim fromTime As TableCell = dataItem("tfrom")
                Dim toDate As TableCell = dataItem("to")
                Dim toTime As TableCell = dataItem("tto")
                Dim name As TableCell = dataItem("name")
                Dim timezone As TableCell = dataItem("timezone")

                If name.Text <> clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgNoAppointmensFound) Then

                    ' Parse the date and time from the grid
                    Dim fromDateWithT As DateTime = Me.HandleDateAndTimeString(CDate(fromDate.Text), fromTime.Text)

                    Dim toColumnDate As String = toDate.Text

                    ' An empty end date, which renders as "&nbsp;", falls back to the start date.
                    If String.IsNullOrEmpty(toColumnDate.Replace("&nbsp;", "")) Then
                        toColumnDate = fromDate.Text
                    End If

                    Dim toDateWithTime As DateTime = Me.HandleDateAndTimeString(CDate(toColumnDate), toTime.Text)
                    ' An empty end time is treated as the end of the day by moving the end to the
                    ' following midnight; for example, a date with no end time becomes the next
                    ' day at 00:00.
                    If String.IsNullOrEmpty(toTime.Text.Replace("&nbsp;", "")) Then toDateWithTime = toDateWithTime.AddDays(1)

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces any earlier sort with a single sort on the clicked field in the new order, so only
    ''' one column is sorted at a time.
    ''' </summary>
    Sub gvAppointments_SortCommand(sender As Object, e As GridSortCommandEventArgs) Handles gvAppointments.SortCommand

        ' Initialize a sort expression
        Dim sortExpr As GridSortExpression = New GridSortExpression()

        sortExpr.FieldName = CStr(e.CommandArgument)

        sortExpr.SortOrder = e.NewSortOrder

        ' Remove previous adhoc sort expressions
        gvAppointments.MasterTableView.SortExpressions.Clear()

        ' Add the sort expression to the sort expressions collection
        gvAppointments.MasterTableView.SortExpressions.AddSortExpression(sortExpr)

        ' Rebind the data
        gvAppointments.MasterTableView.Rebind()

    End Sub

End Class
