' Moves appointments of a service mailbox into a calendar named MovedByCI through Microsoft Graph,
' and applies a user's out-of-office settings from the appointments that belong to that user.
' HandleOoFState first gathers the user's appointments and lets one in-time shutdown appointment
' take precedence. It then applies the first appointment that passes the time, type and template
' checks: it builds reply texts from a template, writes the mailbox settings and sets or resets
' forwarding. When no appointment qualifies, it releases WLB and, depending on SetOnly and the
' current state, disables out-of-office and resets forwarding. The shared strTempListe collects
' the mails of users whose out-of-office was set or left active.
Imports System.Globalization
Imports System.Web.UI.WebControls
Imports Independentsoft.Exchange
Imports Microsoft.Graph
Imports NLog

Partial Public Class clsMSGOoFService


    ''' <summary>
    ''' Finds or creates the MovedByCI calendar, then for each listed appointment re-creates its
    ''' event there by ExchangeID and deletes the original, in list order. A Graph call that throws
    ''' ends the method, so later entries stay unmoved.
    ''' </summary>
    Async Sub Service_Appointments_Move(userIdServiceMailbox As String, AzureAppointments As List(Of UserPropertiesInfo))

        Dim calendarMOVEDBYCI As Microsoft.Graph.Calendar
        Dim hasCalendarMOVEDBYCI As Boolean
        Dim sMovedByCICalendarID As String

        hasCalendarMOVEDBYCI = False

        Dim sMovedByCIName As String = "MovedByCI"

        ' Looks the calendar up by name with a Graph filter; if several calendars share the name,
        ' only the first returned one is used.
        Dim calendars As IUserCalendarsCollectionPage = Await _mssService.Users(userIdServiceMailbox).Calendars.Request().Filter($"Name eq '{sMovedByCIName}'").GetAsync()

        sMovedByCICalendarID = String.Empty
        ' An empty result page leaves the id empty, which leads to creating the calendar below.
        If calendars.Count > 0 Then
            sMovedByCICalendarID = calendars(0).Id
        End If

        If String.IsNullOrEmpty(sMovedByCICalendarID) Then

            calendarMOVEDBYCI = New Microsoft.Graph.Calendar() With {
                    .Name = sMovedByCIName
                }

            ' The created calendar comes back from AddAsync with its server-assigned Id; an empty
            ' Id leaves hasCalendarMOVEDBYCI False and nothing is moved.
            calendarMOVEDBYCI = Await _mssService.Users(userIdServiceMailbox).Calendars.Request().AddAsync(calendarMOVEDBYCI)
            sMovedByCICalendarID = calendarMOVEDBYCI.Id
            hasCalendarMOVEDBYCI = Not String.IsNullOrEmpty(sMovedByCICalendarID)

        Else

            hasCalendarMOVEDBYCI = True

        End If
        ' Entries are moved only when the calendar was found or created with an id.
        If hasCalendarMOVEDBYCI Then


            Dim eventID As String

            For i As Integer = 0 To AzureAppointments.Count - 1
                eventID = AzureAppointments(i).ExchangeID
                ' Reads the event, adds it to the target calendar, then deletes the original. If
                ' AddAsync throws, DeleteAsync is not reached, so the original is kept.
                Dim originalEvent = Await _mssService.Users(userIdServiceMailbox).Events(eventID).Request().GetAsync()
                Dim eventCopy = originalEvent
                Dim copiedEvent = Await _mssService.Users(userIdServiceMailbox).Calendars(sMovedByCICalendarID).Events.Request().AddAsync(eventCopy)
                Await _mssService.Users(userIdServiceMailbox).Events(eventID).Request().DeleteAsync()

            Next

        End If

    End Sub


    ''' <summary>
    ''' ResetOOFState only gates the comparison block near the end of the loop, while selectValues
    ''' and sExtensions are passed straight through to ReplaceTextVariables.
    ''' </summary>
    Async Sub HandleOoFState(userIdServiceMailbox As String, user As OofUser, mySettingsOof As clsTorriLorSettings, AzureAppointments As List(Of UserPropertiesInfo), CustomerSettings As Settings, ResetOOFState As Boolean, selectValues As String, sExtensions As String)

        Dim templateDataCreated As Boolean = False

        ' Holds the user's appointments; it is replaced by a single shutdown entry when one is
        ' found below.
        Dim ForwardsToSet As New List(Of UserPropertiesInfo)

        Log.Info("HandleOoFState: " & user.Mail)

        ' Becomes True once an entry reaches the AppointmentType 0 check; it decides which of the
        ' closing branches run.
        Dim setExtAttributs As Boolean = False

        ForwardsToSet.Clear()

        For i As Integer = 0 To AzureAppointments.Count - 1

            ' Fills a missing eMail from SAMAccountName on the caller's items, then matches
            ' case-insensitively, so "A.B@x" and "a.b@x" both select the entry.
            If String.IsNullOrEmpty(AzureAppointments(i).eMail) Then
                AzureAppointments(i).eMail = AzureAppointments(i).SAMAccountName
            End If

            If (AzureAppointments(i).eMail.ToLower = user.Mail.ToLower) Then
                ForwardsToSet.Add(AzureAppointments(i))
            End If

        Next

        Dim ForwardsToSetFiltered As New List(Of UserPropertiesInfo)

        ' Picks at most one entry: the first in-time one whose lowercased Notes start with
        ' CustomerSettings.Shutdown. Exit For stops at that first match.
        If ForwardsToSet.Count > 0 Then

            For iTmp = 0 To ForwardsToSet.Count - 1

                Dim oItemInfoTmp As UserPropertiesInfo = ForwardsToSet(iTmp)

                Dim preInTimeCheck As Boolean = clsMSGCheckAppointment.CheckIf_Appointment_IsInTime(oItemInfoTmp, Now)
                If preInTimeCheck = False Then
                    Log.Debug($"Appointment is not in Current Timezone - Exit by PRECheckIfAppointmentIsInTime")
                End If

                If preInTimeCheck AndAlso oItemInfoTmp.Notes.ToLower.StartsWith(CustomerSettings.Shutdown) Then
                    ForwardsToSetFiltered.Add(oItemInfoTmp)
                    Exit For
                End If

            Next

        End If

        ' A found shutdown entry becomes the only candidate; otherwise all of the user's entries
        ' remain in their list order.
        If ForwardsToSetFiltered.Count = 1 Then
            ForwardsToSet = ForwardsToSetFiltered
        End If

        ' Tries entries in order. Continue For moves on to the next entry, and the Exit For at the
        ' loop's end stops after the first entry that is fully applied.
        For i = 0 To ForwardsToSet.Count - 1

            Dim oItemInfo As UserPropertiesInfo = ForwardsToSet(i)

            Dim preInTimeCheck As Boolean = clsMSGCheckAppointment.CheckIf_Appointment_IsInTime(oItemInfo, Now)
            If preInTimeCheck = False Then
                Log.Debug($"Appointment is not in Current Timezone - Exit by PRECheckIfAppointmentIsInTime")
                Continue For
            End If
            Log.Debug($"Contine after PRE-CHECK...")

            oItemInfo.From = oItemInfo.From
            oItemInfo.To = oItemInfo.To

            Dim fullDayAppointment As Boolean = False
            ' With JustSwitchFullDay on, only entries whose OutOfOffice flag is True are used.
            If oItemInfo.OutOfOffice = False AndAlso CustomerSettings.JustSwitchFullDay = True Then
                Log.Debug($"Appointment is not FullDay. Option to set is disabled")
                Continue For
            End If

            Dim inTime As Boolean = clsMSGCheckAppointment.CheckIf_Appointment_IsInTime(oItemInfo, Now)
            If inTime = False Then
                Log.Debug($"Appointment is not in Current Timezone - Exit by CheckIfAppointmentIsInTime")
            End If
            If inTime = False Then Continue For

            ' Snapshots the user's current settings before they are overwritten below, so they can
            ' be compared when ResetOOFState is False.
            Dim oOutOfOffice As New Independentsoft.Exchange.OutOfOffice()
            oOutOfOffice.Duration = New Independentsoft.Exchange.TimeDuration(user.OofSettings.Duration.StartTime, user.OofSettings.Duration.EndTime)
            oOutOfOffice.ExternalAudience = user.OofSettings.ExternalAudience
            oOutOfOffice.ExternalReply = New Independentsoft.Exchange.ReplyBody()
            oOutOfOffice.ExternalReply.Language = user.OofSettings.ExternalReply.Language
            oOutOfOffice.ExternalReply.Message = user.OofSettings.ExternalReply.Message
            oOutOfOffice.InternalReply = New Independentsoft.Exchange.ReplyBody()
            oOutOfOffice.InternalReply.Language = user.OofSettings.InternalReply.Language
            oOutOfOffice.InternalReply.Message = user.OofSettings.InternalReply.Message
            oOutOfOffice.State = user.OofSettings.State

            Log.Debug($"Process Appointment From: {oItemInfo.From} -- To: {oItemInfo.To} -- Switch at: {oItemInfo.Switchfrom}")

            ' Only AppointmentType 0 is processed. The flag is set here, before the template
            ' lookup, so an entry skipped later for a missing template still leaves it True.
            If oItemInfo.AppointmentType <> 0 Then
                Log.Debug($"Ignore while Appointmenttype <>0")
                Continue For
            Else
                setExtAttributs = True
            End If

            Dim hasTimeForSpecialDay As Boolean = False

            ' A TFrom value means a time window on the day. After the end-time check, From and To
            ' are rebuilt from their dates plus the "HH:mm" parts of TFrom and TTo, then converted
            ' to UTC; for example, TFrom "08:30" gives that date at 08:30 local time. A part that
            ' is not numeric makes CInt throw.
            If Not String.IsNullOrEmpty(oItemInfo.TFrom) Then
                hasTimeForSpecialDay = True

                Log.Debug($"CheckIfAppointmentEndTimeIsInTime")
                inTime = clsMSGCheckAppointment.CheckIf_Appointment_EndTime_IsInTime(oItemInfo, Now)

                If inTime = False Then
                    Log.Debug($"Appointment EndTime is not in Current Timezone - Exit by CheckIfAppointmentIsInEndTimeTime")
                    ' The window has already ended, so this entry no longer counts as scheduled.
                    setExtAttributs = False
                    Continue For
                End If


                Dim arrH = Split(oItemInfo.TFrom, ":")
                Dim HH = CInt(arrH(0))
                Dim MM = CInt(arrH(1))
                oItemInfo.From = oItemInfo.From.Date.AddHours(HH).AddMinutes(MM).ToUniversalTime()

                arrH = Split(oItemInfo.TTo, ":")
                HH = CInt(arrH(0))
                MM = CInt(arrH(1))
                oItemInfo.To = oItemInfo.To.Date.AddHours(HH).AddMinutes(MM).ToUniversalTime()
                Log.Debug($"STANDARD - Setting scheduled date from {oItemInfo.From} to {oItemInfo.To}. ")
            Else
                hasTimeForSpecialDay = False
            End If

            Dim oForwardInfo As New ForwardInfo()

            Log.Debug($"SetOOFState start")
            ' Forwarding data is filled only when Forward is set: Azure uses ForwardsAMAccountName
            ' directly, otherwise the AD lookup is used. Exceptions are logged, and processing
            ' goes on with whatever fields were already filled.
            If Not String.IsNullOrEmpty(oItemInfo.Forward) Then
                Try
                    If gSettings.IsAzure Then
                        oForwardInfo.AltRecipient = oItemInfo.ForwardsAMAccountName
                    Else
                        oForwardInfo.AltRecipient = myADcontroller.GetForwardUserBysAmAccountName(oItemInfo)
                    End If
                    oForwardInfo.DeliverAndRedirect = oItemInfo.ToMeToo
                    oForwardInfo.InfoOnly = oItemInfo.ForwardInfoOnly
                Catch ex As Exception
                    Log.Error(ex.ToString)
                End Try
            End If

            Dim ExternalText As String = String.Empty
            Dim InternalText As String = String.Empty
            Dim sTemplateName As String = String.Empty

            ' The .txt to .htm rewrite changes only oItemInfo.Template. The lookup uses
            ' sTemplateName, captured before the rewrite, and matches it case-insensitively
            ' against CustomerSettings.Templates; no match skips the entry.
            If Not String.IsNullOrEmpty(oItemInfo.Template) Then

                sTemplateName = oItemInfo.Template
                If oItemInfo.Template.ToLower.EndsWith(".txt") Then
                    oItemInfo.Template = oItemInfo.Template.Substring(0, oItemInfo.Template.Length - 4) & ".htm"
                End If

                Log.Debug($"Use Template set in INFO: {sTemplateName}")
                Dim sTemplate As String = String.Empty
                Dim TemplateFound As Boolean = False
                For ii = 0 To CustomerSettings.Templates.Count - 1
                    If CustomerSettings.Templates(ii).ToLower = sTemplateName.ToLower Then
                        TemplateFound = True
                        sTemplate = GetTemplate(userIdServiceMailbox, sTemplateName, CustomerSettings)
                        Log.Debug($"Template-loaded: {sTemplateName}")
                        Exit For
                    End If
                Next

                If Not TemplateFound Then
                    Log.Error($"Template-Error (NOT FOUND): {sTemplateName}")
                    Continue For
                End If

                ' The same template is expanded twice: flag True gives the external text and False
                ' the internal text.
                ExternalText = ReplaceTextVariables(user, sTemplate, ForwardsToSet, oForwardInfo, oItemInfo, True, CustomerSettings, selectValues, sExtensions)
                InternalText = ReplaceTextVariables(user, sTemplate, ForwardsToSet, oForwardInfo, oItemInfo, False, CustomerSettings, selectValues, sExtensions)

            Else
                Dim sTemplate As String = String.Empty
                ' Without an explicit template, CheckforOtherTemplate chooses a name from the
                ' user, the settings and the group info, and that name goes through the same
                ' lookup.
                Dim sTemplateNameTemp As String = CheckforOtherTemplate(user, mySettingsOof, CustomerSettings.GroupInfoList)

                Dim TemplateFound As Boolean = False
                For ii = 0 To CustomerSettings.Templates.Count - 1
                    If CustomerSettings.Templates(ii).ToLower = sTemplateNameTemp.ToLower Then
                        TemplateFound = True
                        sTemplate = GetTemplate(userIdServiceMailbox, sTemplateNameTemp, CustomerSettings)
                        Log.Debug($"Template-loaded: {sTemplateNameTemp}")
                        Exit For
                    End If
                Next

                If Not TemplateFound Then
                    Log.Error($"Template-Error (NOT FOUND): {sTemplateNameTemp}")
                    Continue For
                End If

                Dim AppsList As List(Of UserPropertiesInfo) = ForwardsToSet

                ExternalText = ReplaceTextVariables(user, sTemplate, AppsList, oForwardInfo, oItemInfo, True, CustomerSettings, selectValues, sExtensions)
                InternalText = ReplaceTextVariables(user, sTemplate, AppsList, oForwardInfo, oItemInfo, False, CustomerSettings, selectValues, sExtensions)

            End If

            ' A time window gives Scheduled with the exact From and To. Otherwise the state is
            ' Enabled and the end is To plus one day, so a To on day D ends at the same time on
            ' day D+1.
            If hasTimeForSpecialDay Then
                user.OofSettings.Duration.StartTime = oItemInfo.From
                user.OofSettings.Duration.EndTime = oItemInfo.To
                user.OofSettings.State = OutOfOfficeState.Scheduled
            Else
                user.OofSettings.Duration.StartTime = oItemInfo.From
                user.OofSettings.Duration.EndTime = oItemInfo.To.AddDays(1)
                user.OofSettings.State = OutOfOfficeState.Enabled
            End If

            ' templateDataCreated stays False in this method, so both reply bodies are replaced
            ' with the new texts, and their Language is left unset.
            If templateDataCreated = False Then
                user.OofSettings.ExternalReply = New Independentsoft.Exchange.ReplyBody
                user.OofSettings.ExternalReply.Message = ExternalText
                user.OofSettings.InternalReply = New Independentsoft.Exchange.ReplyBody
                user.OofSettings.InternalReply.Message = InternalText
            End If

            ' ExtSend All maps to All, KnowContacts maps to Known, and any other value maps to
            ' None.
            If oItemInfo.ExtSend = clsWebsiteSettings.SendInternalAllExternal.All Then
                Log.Debug("Out-of-Office State ExternalAudience.All")
                user.OofSettings.ExternalAudience = Independentsoft.Exchange.ExternalAudience.All
            ElseIf oItemInfo.ExtSend = clsWebsiteSettings.SendInternalAllExternal.KnowContacts Then
                Log.Debug("Out-of-Office State ExternalAudience.Known")
                user.OofSettings.ExternalAudience = Independentsoft.Exchange.ExternalAudience.Known
            Else
                Log.Debug("Out-of-Office State ExternalAudience.None")
                user.OofSettings.ExternalAudience = Independentsoft.Exchange.ExternalAudience.None
            End If

            ' Compares the snapshot with the new settings field by field. A non-zero bitwise And
            ' of WLBJustWLB and the previous state also counts as a difference, and the result is
            ' only logged.
            If ResetOOFState = False Then
                Dim AllSettingsEqual As Boolean = True

                If oOutOfOffice.ExternalAudience <> user.OofSettings.ExternalAudience Then AllSettingsEqual = False

                If oOutOfOffice.ExternalReply.Language <> user.OofSettings.ExternalReply.Language Then AllSettingsEqual = False
                If oOutOfOffice.ExternalReply.Message <> user.OofSettings.ExternalReply.Message Then AllSettingsEqual = False

                If oOutOfOffice.InternalReply.Language <> user.OofSettings.InternalReply.Language Then AllSettingsEqual = False
                If oOutOfOffice.InternalReply.Message <> user.OofSettings.InternalReply.Message Then AllSettingsEqual = False

                If oOutOfOffice.State <> user.OofSettings.State Then AllSettingsEqual = False

                If CInt(oItemInfo.WLBJustWLB) And oOutOfOffice.State Then AllSettingsEqual = False

                Dim sValue = AllSettingsEqual.ToString
                Log.Debug("AllSettingsEqual: " & sValue)

            End If
            ' WLB handling runs before the mailbox settings are written.
            HandleWLB(oItemInfo, CustomerSettings)

            ' Writes the prepared user.OofSettings to the mailbox; the returned value is not used
            ' further.
            Dim setMailboxSettings = Await UpdateUserOOFManagerMailBoxSettings(user)

            ' Forwarding is touched only when the user's extension attribute allows it. InfoOnly
            ' clears forwarding instead of setting it.
            If user.CanChangeForwarding(CustomerSettings.xtensionAttribut) Then

                If oForwardInfo.InfoOnly Then
                    ResetForwardInfo(user)
                    Log.Debug($"Forwarding reset. Info only is set")
                Else
                    SetForwardInfo(user, oForwardInfo, CustomerSettings)
                    Log.Debug($"Forwarding changed")
                End If
            Else
                Log.Debug($"Forwarding skipped")
            End If

            ' Stops after the first fully applied entry, so later entries never override it.
            Exit For
        Next

        Log.Debug("hasScheduledOofToday: " & setExtAttributs.ToString & " --- SetOnly: " & CustomerSettings.SetOnly.ToString)

        ' Records the user once when an entry was applied.
        If setExtAttributs Then
            If Not strTempListe.Contains(user.Mail) Then strTempListe.Add(user.Mail)
        End If


        ' No applicable entry means WLB is released.
        If setExtAttributs = False Then
            Log.Debug($"No Schedule, Release WLB...")
            ReleaseWLB(CustomerSettings)
        End If

        ' With SetOnly False, out-of-office is disabled and forwarding is reset unless
        ' CheckforIgnore reports the user as locked.
        If setExtAttributs = False AndAlso CustomerSettings.SetOnly = False Then

            Dim ignoreWhileLocked As Boolean = CheckforIgnore(user, CustomerSettings.GroupInfoList)
            Log.Debug($"ignoreWhileLocked A: {ignoreWhileLocked}")
            If ignoreWhileLocked = False Then
                Log.Debug($"RESET Forwardinfo / State while no schedule and switch back...")
                user.OofSettings.State = Independentsoft.Exchange.OutOfOfficeState.Disabled
                Dim setMailboxSettings = Await UpdateUserOOFManagerMailBoxSettings(user)

                If user.CanChangeForwarding(CustomerSettings.xtensionAttribut) Then ResetForwardInfo(user)

            Else
                Log.Debug($"Not set to In Office, While xData15 = x, i or s (ignored)")
            End If

        ElseIf setExtAttributs = False AndAlso user.OofSettings.State = Independentsoft.Exchange.OutOfOfficeState.Disabled Then

            Dim ignoreWhileLocked As Boolean = CheckforIgnore(user, CustomerSettings.GroupInfoList)
            Log.Debug($"ignoreWhileLocked B: {ignoreWhileLocked}")

            Dim fws As ForwardInfo = GetForwardInfo()
            ' Forward info with an empty AltRecipient also counts as ignore; Nothing leaves the
            ' CheckforIgnore result as it is.
            If fws IsNot Nothing AndAlso String.IsNullOrEmpty(fws.AltRecipient) Then ignoreWhileLocked = True


            If ignoreWhileLocked = False Then
                Log.Debug($"RESET Forwardinfo / State while no schedule State and userstate is disabled --- switch back...")
                user.OofSettings.State = Independentsoft.Exchange.OutOfOfficeState.Disabled
                Dim setMailboxSettings = Await UpdateUserOOFManagerMailBoxSettings(user)

                If user.CanChangeForwarding(CustomerSettings.xtensionAttribut) Then ResetForwardInfo(user)
            Else
                If fws IsNot Nothing AndAlso String.IsNullOrEmpty(fws.AltRecipient) = False Then
                    Log.Debug($"Not set to In Office, While xData15 = x, i or s (ignored)")
                End If
            End If

        ElseIf setExtAttributs = False AndAlso user.OofSettings.State <> Independentsoft.Exchange.OutOfOfficeState.Disabled AndAlso CustomerSettings.SetOnly = True Then

            ' Under SetOnly, an out-of-office that is still active is left unchanged and the user
            ' is recorded.
            If Not strTempListe.Contains(user.Mail) Then strTempListe.Add(user.Mail)

        End If

    End Sub


End Class
