' Reads rules, messages, appointments, free/busy data and tasks from Exchange mailboxes through
' the Independentsoft.Exchange client in ewsService, and copies the results into the program's own
' return types. The rule methods look for rules named "CI-Out-of-Office-Manager" (matched
' case-insensitively): one removes duplicates and returns the survivor, the other reads its
' forward target and delivery mode. DoWork runs that read on a pool thread with a 30-second limit
' and shares the NotCompletedUsers list with later runs of the handler. Message and appointment
' searches page through results 100 items at a time. Free/busy lookups fall back once to a
' delegate session. Where the public read methods catch ServiceRequestException or WebException,
' they log it and rethrow it as a plain Exception that carries only the message.
Option Strict On
Imports Newtonsoft.Json
Imports System.Threading
Imports Telerik.Web.UI
Imports Independentsoft.Exchange
Imports NLog
Imports System.DirectoryServices
Imports galnetix.clsCalendarItem
Imports System.Web.Services.Protocols

Partial Public Class clsWebService

    ''' <summary>
    ''' Returns the first rule named "CI-Out-of-Office-Manager" for the session mailbox after
    ''' deleting any duplicates, or Nothing on timeout, on a missing response, when no rule matches,
    ''' or on any error after the first read.
    ''' </summary>
    Public Function GetForWardRuleAsRule() As Independentsoft.Exchange.Rule

        Dim frRe As GetRulesResponse = Nothing

        ' Only TimeoutException is caught around the first GetRules call, and it ends the function
        ' with Nothing; any other exception from this call reaches the caller.
        Try
            Dim sMail As String = ewsMailbox.EmailAddress
            frRe = ewsService.GetRules(sMail)

        Catch ex As TimeoutException
            Log.Debug("TIMEOUT GetForWardRuleAsRule Ex:" & ex.ToString())
            Exit Function
        End Try

        Try

            Log.Debug("GetForWardRuleAsRule 2")

            Dim sReturn As String = String.Empty

            If frRe Is Nothing Then
                Log.Debug("GetForWardRuleAsRule frR is nothing!")
                'nothing to do
                Return Nothing
            End If

            Log.Debug("GetForWardRuleAsRule 2a: " & frRe.Rules.Count)

            ' Clean multiple rules, if more than one exist:
            Dim ruleFound As Boolean = False
            Dim someRuleWasDeleted As Boolean = False
            ' The first match is kept and every later match is deleted. With three matching rules,
            ' the first passes untouched and the second and third are deleted.
            For i As Integer = 0 To frRe.Rules.Count - 1

                ' If rule was found twice or more -> delete all, except one:
                If frRe.Rules(i).DisplayName.ToLower() = "CI-Out-of-Office-Manager".ToLower() Then
                    ' ruleFound is set only after this test, so the first matching rule never
                    ' enters this branch.
                    If ruleFound Then
                        If frRe.OutlookRuleBlobExists Then
                            Try
                                Log.Debug("frR OutlookRuleBlobExists: " & frRe.Rules(i).DisplayName)
                                ' UpdateRule with True runs in its own Try. If it fails, the
                                ' failure is only logged and the deletion below still runs.
                                ewsService.UpdateRule(frRe.Rules(i), True)

                                Log.Debug("frR OutlookRuleBlob removed")
                            Catch ex As Exception
                                Log.Debug("DeleteDelegate OutlookRuleBlobExists Ex:" & ex.ToString())
                            End Try
                        End If
                        Log.Debug("More then one Rule of CI-Ot-of-Office-Manger exist and will be deleted: " & frRe.Rules(i).Id)
                        ' DeleteRule is not guarded. A failure here jumps to the outer Catch, and
                        ' the function returns Nothing without reaching the second pass.
                        ewsService.DeleteRule(frRe.Rules(i).Id)
                        someRuleWasDeleted = True
                    End If
                    ruleFound = True
                End If

            Next

            ' Receive rule settings again, if something was deleted:
            If someRuleWasDeleted Then
                ' The rules are read again after a deletion, so the second pass walks the list as
                ' the server now holds it rather than the stale response.
                Dim sMail As String = ewsMailbox.EmailAddress
                frRe = ewsService.GetRules(sMail)
            End If

            ' Clean correct rule according to its settings:
            For i = 0 To frRe.Rules.Count - 1
                Log.Debug("GetForWardRuleAsRule 3: " & (i + 1).ToString & "-- of: " & frRe.Rules.Count)
                ' The second pass returns at the first matching rule, which after the cleanup is
                ' the single surviving copy.
                Dim frRC As Rule = frRe.Rules(i)

                If frRC.DisplayName.ToLower() = "CI-Out-of-Office-Manager".ToLower() Then

                    If frRe.OutlookRuleBlobExists Then
                        Try
                            Log.Debug("frR OutlookRuleBlobExists: " & frRC.DisplayName)
                            ' The kept rule gets the same UpdateRule call as the deleted
                            ' duplicates, and a failure is likewise only logged, so the rule is
                            ' still returned.
                            ewsService.UpdateRule(frRC, True)

                            Log.Debug("frR OutlookRuleBlob removed")
                        Catch ex As Exception
                            Log.Debug("DeleteDelegate OutlookRuleBlobExists Ex:" & ex.ToString())
                        End Try
                    End If

                    sReturn = frRC.Id
                    Log.Debug("Rule found ID: " & sReturn)
                    Return frRC

                End If
            Next

            ' we did not find the rule
            Return Nothing

        Catch ex As Exception
            ' Any exception after the first read is logged and turned into a Nothing result.
            Log.Debug("GetForWardRuleAsRule Ex:" & ex.ToString())

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Runs DoWorkHandler asynchronously and waits at most 30 seconds for it. On time it returns
    ''' the handler's result. Otherwise it records the mailbox address in NotCompletedUsers and
    ''' throws an ApplicationException naming arg.Mail.
    ''' </summary>
    Public Function DoWork(arg As clsForwardInfo) As ForwardInfo

        Dim cli As New WorkDelegate(AddressOf DoWorkHandler)
        ' BeginInvoke queues DoWorkHandler on a thread-pool thread and returns at once, so the
        ' wait below is what bounds the call.
        Dim tag = cli.BeginInvoke(arg, Nothing, Nothing)
        If Not tag.IsCompleted Then
            ' wait for 30 seconds
            tag.AsyncWaitHandle.WaitOne(30000, True) ' iTimeout in Milliseconds
            ' The second check separates a real timeout from a handler that finished just as the
            ' wait ended.
            If Not tag.IsCompleted Then
                ' The address stored here is ewsMailbox.EmailAddress. DoWorkHandler later compares
                ' the list with arg.Mail, so the entry only matches when the two strings are
                ' equal.
                NotCompletedUsers.Add(ewsMailbox.EmailAddress)
                ' Because this method throws and never calls EndInvoke itself, the callback calls
                ' EndInvoke once the handler finally completes. The infinite timeout and
                ' executeOnlyOnce = True make it fire a single time, and any exception it raises
                ' is only logged.
                ThreadPool.RegisterWaitForSingleObject(tag.AsyncWaitHandle, Sub(state As Object, timedOut As Boolean)
                                                                                 Try
                                                                                     cli.EndInvoke(tag)
                                                                                 Catch ex As Exception
                                                                                     Log.Debug("DoWork EndInvoke Ex:" & ex.ToString())
                                                                                 End Try
                                                                             End Sub, Nothing, System.Threading.Timeout.Infinite, True)
                Throw New ApplicationException("ERROR - Timeout RuleForwardingUser CHECK/DELETE corrupt rules for user: " & arg.Mail)
            End If
        End If
        ' EndInvoke hands back the handler's ForwardInfo, or rethrows an exception that escaped
        ' the handler.
        Return cli.EndInvoke(tag)

    End Function

    ''' <summary>
    ''' Reads the "CI-Out-of-Office-Manager" rule and fills a ForwardInfo with its forward address
    ''' and delivery mode. It returns Nothing on timeout, when there is no response, or when the
    ''' mailbox is listed in NotCompletedUsers, and returns an empty ForwardInfo when no rule
    ''' matches.
    ''' </summary>
    Private Function DoWorkHandler(arg As clsForwardInfo) As ForwardInfo

        Log.Debug("RuleForwardingUser 1")

        Dim ret As New ForwardInfo

        Try

            Dim frR As Independentsoft.Exchange.GetRulesResponse = Nothing

            Try
                ' GetRules is called here without an address, unlike GetForWardRuleAsRule, which
                ' passes ewsMailbox.EmailAddress.
                frR = ewsService.GetRules
            Catch ex As TimeoutException
                Log.Debug("TIMEOUT RuleForwardingUser Ex:" & ex.ToString())
                ' Exit Function leaves the result at its default, so DoWork returns Nothing for a
                ' timed-out read.
                Exit Function
            End Try

            Log.Debug("RuleForwardingUser 2")

            'If user not completed before -> vonnichts Gutes kommt von Nichts Gutem, also mache nichts mehr.
            If NotCompletedUsers IsNot Nothing Then
                ' This check runs after GetRules returns. A handler that DoWork already abandoned
                ' finds its address here, removes the entry, and returns Nothing instead of a
                ' result nobody waits for.
                If NotCompletedUsers.Contains(arg.Mail) Then
                    Log.Error("- EXIT, while READ impossible: " & arg.Mail)
                    'Switch user back to the Corrupted List, since he is still uncompleted yet!
                    NotCompletedUsers.Remove(arg.Mail)
                    Return Nothing
                End If
            End If

            Dim sReturn As String = String.Empty

            If frR Is Nothing Then
                Log.Debug("RuleForwardingUser frR is nothing!: " & arg.Mail)
                'nothing to do
                Return Nothing
            End If

            ' Exit For stops at the first matching rule. If none matches, ret comes back with its
            ' default AltRecipient and DeliverAndRedirect.
            For i As Integer = 0 To frR.Rules.Count - 1
                Log.Debug("RuleForwardingUser 3")
                Dim frRC As Independentsoft.Exchange.Rule = frR.Rules(i)

                If frRC.DisplayName.ToLower() = "CI-Out-of-Office-Manager".ToLower() Then
                    Log.Debug("RuleForwardingUser 4")
                    sReturn = frRC.Id
                    Log.Debug("Rule found ID: " & sReturn)

                    Dim sFWTo As String = String.Empty

                    ' ForwardAsAttachmentToRecipients(0) is read only when the list is not empty;
                    ' otherwise the plain forward address below is tried.
                    If arg.ForwardInRuleAsAttachent Then
                        If frRC.Actions.ForwardAsAttachmentToRecipients.Count > 0 Then
                            sFWTo = frRC.Actions.ForwardAsAttachmentToRecipients(0).EmailAddress
                        End If
                        Try
                            ' Indexing ForwardToRecipients(0) throws when that list is empty. The
                            ' empty Catch swallows this and leaves sFWTo as it was, so the
                            ' attachment recipient, if any, stays the result.
                            If Not String.IsNullOrEmpty(frRC.Actions.ForwardToRecipients(0).EmailAddress) AndAlso
                                String.IsNullOrEmpty(sFWTo) Then
                                sFWTo = frRC.Actions.ForwardToRecipients(0).EmailAddress
                            End If
                        Catch ex As Exception

                        End Try

                    Else
                        ' Without attachment mode the order is: first forward recipient, else
                        ' first redirect recipient, else first forward-as-attachment recipient. A
                        ' rule with only a redirect to one address yields that address.
                        If frRC.Actions.ForwardToRecipients.Count > 0 Then
                            sFWTo = frRC.Actions.ForwardToRecipients(0).EmailAddress
                        ElseIf frRC.Actions.RedirectToRecipients.Count > 0 Then
                            sFWTo = frRC.Actions.RedirectToRecipients(0).EmailAddress
                        End If
                        Try
                            If frRC.Actions.ForwardAsAttachmentToRecipients.Count > 0 AndAlso Not String.IsNullOrEmpty(frRC.Actions.ForwardAsAttachmentToRecipients(0).EmailAddress) AndAlso
                                String.IsNullOrEmpty(sFWTo) Then
                                sFWTo = frRC.Actions.ForwardAsAttachmentToRecipients(0).EmailAddress
                            End If
                        Catch ex As Exception
                        End Try
                    End If

                    ' AltRecipient stays an empty string when none of the three recipient lists
                    ' gave an address.
                    ret.AltRecipient = sFWTo
                    ' DeliverAndRedirect is the negation of the rule's Delete action. A rule whose
                    ' Delete is True gives False, meaning the original is not kept.
                    ret.DeliverAndRedirect = frRC.Actions.Delete = False
                    Exit For
                End If

            Next

        Catch ex As Exception
            ' Exceptions here are only logged, and ret is returned with whatever was filled before
            ' the failure.
            Log.Debug("RuleForwardingUser Ex:" & ex.ToString())
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Lists Inbox messages of sMailbox that match the chosen filters, all combined with And, and
    ''' raises BgwInfo after each page that is not the last. Each hit is fetched again in full to
    ''' fill a clsMessage.
    ''' </summary>
    Public Function GetMessagesFromMailbox(ByVal sMailbox As String, ReadMessages As Boolean, UnReadMessages As Boolean, HasAttachments As Boolean, ReceivedAfter As Boolean, DateFrom As DateTime) As List(Of clsMessage)
        Dim _ret As New List(Of clsMessage)

        Try
            Log.Debug("GetMessagesFromMailbox 1")
            Dim mb As New Independentsoft.Exchange.Mailbox(sMailbox)

            Dim StandardViewID As New StandardFolderId(StandardFolder.Inbox, mb)


            ' ReadMessages adds IsRead = True and UnReadMessages adds IsRead = Not True, i.e.
            ' False. Setting both or neither applies no read filter at all.
            Dim qIsRead As New IsEqualTo(MessagePropertyPath.IsRead, ReadMessages)
            Dim qIsNotRead As New IsEqualTo(MessagePropertyPath.IsRead, Not UnReadMessages)
            Dim qHasAttachments As New IsEqualTo(ItemPropertyPath.HasAttachments, HasAttachments)
            ' DateFrom is inclusive, and this filter is only applied when ReceivedAfter is True.
            Dim qReceivedAfter As New IsGreaterThanOrEqualTo(MessagePropertyPath.ReceivedTime, DateFrom)

            Dim lstRestriction As New List(Of Restriction)

            If ReadMessages AndAlso Not UnReadMessages Then
                lstRestriction.Add(qIsRead)
            End If
            If UnReadMessages AndAlso Not ReadMessages Then
                lstRestriction.Add(qIsNotRead)
            End If
            If HasAttachments Then
                lstRestriction.Add(qHasAttachments)
            End If
            If ReceivedAfter Then
                lstRestriction.Add(qReceivedAfter)
            End If

            Dim res As FindItemResponse = Nothing

            ' The And restriction is built even when empty, but FindItem only receives it when at
            ' least one filter was added.
            Dim andQ As New [And](lstRestriction)

            Dim iPageOffset As Integer = 0
            Do
                ' Each request asks for up to 100 items starting at iPageOffset from the beginning
                ' of the view.
                Dim ipw As New IndexedPageView(iPageOffset, IndexBasePoint.Beginning, 100)
                If lstRestriction.Count = 0 Then
                    res = ewsService.FindItem(StandardViewID, MessagePropertyPath.AllPropertyPaths, ipw)
                Else
                    res = ewsService.FindItem(StandardViewID, MessagePropertyPath.AllPropertyPaths, andQ, ipw)
                End If
                For i As Integer = 0 To res.Items.Count - 1
                    If TypeOf res.Items(i) Is Independentsoft.Exchange.Message Then

                        Dim clsmail As New clsMessage

                        ' GetMessage makes one more service call per message, so a page of 100
                        ' messages costs 101 requests.
                        Dim msg1 As Independentsoft.Exchange.Message = ewsService.GetMessage(res.Items(i).ItemId)

                        clsmail.Subject = msg1.Subject
                        clsmail.FromName = msg1.From.Name
                        Dim sRecipient As String = String.Empty
                        Dim ir As Integer

                        For ir = 0 To msg1.ToRecipients.Count - 1
                            ' Recipient display names are joined with ";" and no trailing
                            ' separator, so two recipients A and B become "A;B".
                            sRecipient = sRecipient & msg1.ToRecipients(ir).Name

                            If ir < msg1.ToRecipients.Count - 1 Then
                                sRecipient &= ";"
                            End If
                        Next
                        clsmail.ToMail = sRecipient
                        ' A failure reading ReceivedTime is ignored, leaving the clsMessage field
                        ' at its default.
                        Try
                            clsmail.ReceivedTime = msg1.ReceivedTime
                        Catch ex As Exception

                        End Try

                        If msg1.IsRead Then
                            clsmail.IsRead = True
                        Else
                            clsmail.IsRead = False
                        End If

                        If msg1.HasAttachments Then
                            clsmail.HasAttachments = True
                        Else
                            clsmail.HasAttachments = False
                        End If

                        ' The ItemId is taken from the search result rather than from the fetched
                        ' message.
                        clsmail.ItemID = res.Items(i).ItemId
                        _ret.Add(clsmail)

                    End If
                Next

                ' The next offset comes from the response. With 250 items the offsets run 0, 100,
                ' 200, and after the third page the offset of 250 equals TotalItemsInView and the
                ' loop ends.
                If res.IndexedPagingOffset >= res.TotalItemsInView Then
                    Exit Do
                Else
                    iPageOffset = res.IndexedPagingOffset
                    ' BgwInfo reports progress as offset and total, for example (100, 250) then
                    ' (200, 250). It is not raised after the final page.
                    RaiseEvent BgwInfo(res.IndexedPagingOffset, res.TotalItemsInView)
                End If

            Loop

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE GetMessagesFromMailbox: " & ex.Message.ToString())
            ' Only the message text survives the rethrow; the original exception type and stack
            ' trace are dropped.
            Throw New Exception(ex.Message.ToString())
        Catch ex As System.Net.WebException
            Log.Error("WE GetMessagesFromMailbox: " & ex.Message.ToString())
            Throw New Exception(ex.Message.ToString())
        End Try

        Return _ret

    End Function


    ''' <summary>
    ''' Lists Calendar items of sMailbox inside a window of days on either side of today. Each
    ''' recurring master is expanded into up to 50 occurrences.
    ''' </summary>
    Public Function GetAppointmentsFromMailbox(ByVal sMailbox As String, ByVal days As Integer) As List(Of clsAppointmentReturn)
        Dim lReturn As New List(Of clsAppointmentReturn)

        Try
            Log.Debug("GetAppointmentsFromMailbox 1")
            Dim mb As New Independentsoft.Exchange.Mailbox(sMailbox)

            Dim StandardViewID As New StandardFolderId(StandardFolder.Calendar, mb)


            ' DateTime.Today is midnight, so days = 7 keeps items starting at or after midnight
            ' seven days back and ending at or before midnight seven days ahead.
            Dim _startQ As New IsGreaterThanOrEqualTo(AppointmentPropertyPath.StartTime, DateAdd(DateInterval.Day, -days, DateTime.Today))
            Dim _endQ As New IsLessThanOrEqualTo(AppointmentPropertyPath.EndTime, DateAdd(DateInterval.Day, days, DateTime.Today))

            Dim andQ As New [And](_startQ, _endQ)

            Dim iPageOffset As Integer = 0
            Do
                Dim ipw As New IndexedPageView(iPageOffset, IndexBasePoint.Beginning, 100)
                ' This FindItem call passes no property paths, unlike the message search, and
                ' pages 100 at a time in the same way.
                Dim res As FindItemResponse = ewsService.FindItem(StandardViewID, andQ, ipw)

                For i As Integer = 0 To res.Items.Count - 1
                    If TypeOf res.Items(i) Is Independentsoft.Exchange.Appointment Then
                        Try
                            Dim clsa As New clsAppointmentReturn
                            Dim appItem As Independentsoft.Exchange.Appointment = DirectCast(res.Items(i), Appointment)

                            Log.Debug("Subject = " & appItem.Subject)
                            Log.Debug("StartTime = " & appItem.StartTime)
                            Log.Debug("EndTime = " & appItem.EndTime)
                            Log.Debug("Body Preview = " & appItem.BodyPlainText)
                            Log.Debug("----------------------------------------------------------------")

                            clsa.Subject = appItem.Subject
                            clsa.EndTime = appItem.EndTime
                            clsa.StartTime = appItem.StartTime
                            clsa.ItemID = appItem.ItemId
                            clsa.Categories = appItem.Categories

                            ' For a series master, the master is read again and its occurrences
                            ' are requested by index through an OccurrenceItemId built from the
                            ' master's Id and ChangeKey.
                            If appItem.InstanceType = InstanceType.RecurringMaster Then
                                Dim appSerie As Independentsoft.Exchange.Appointment = Service_Get_Item_Appointment(res.Items(i).ItemId)

                                Dim OccurrenceItemId1 As New OccurrenceItemId(appSerie.ItemId.Id, appSerie.ItemId.ChangeKey)
                                Dim bSuccess As Boolean = False
                                ' Indexes run 1 to 50, and each occurrence is added as returned,
                                ' with no check against the date window.
                                For iSerieAppointment = 1 To 50
                                    Try
                                        OccurrenceItemId1.Index = iSerieAppointment
                                        Dim clsaSerieAdd As New clsAppointmentReturn
                                        Dim appItemSerieAdd As Independentsoft.Exchange.Appointment = Service_Get_Item_Appointment(OccurrenceItemId1)
                                        clsaSerieAdd.Subject = appItemSerieAdd.Subject & " (Serie)"
                                        clsaSerieAdd.StartTime = appItemSerieAdd.StartTime
                                        clsaSerieAdd.EndTime = appItemSerieAdd.EndTime
                                        clsaSerieAdd.ItemID = appItemSerieAdd.ItemId
                                        clsaSerieAdd.Categories = appItemSerieAdd.Categories
                                        If clsaSerieAdd IsNot Nothing Then
                                            lReturn.Add(clsaSerieAdd)
                                            bSuccess = True
                                        End If
                                    Catch ex As Exception
                                        ' The first index that fails ends the expansion, which is
                                        ' how a series shorter than 50 stops.
                                        Exit For
                                    End Try
                                Next

                                ' The master itself is added only when not a single occurrence
                                ' could be read.
                                If bSuccess = False Then
                                    lReturn.Add(clsa)
                                End If

                            Else 'single item (or TypeOf item = occurence)
                                If clsa IsNot Nothing Then
                                    lReturn.Add(clsa)
                                End If
                            End If
                        Catch ex As Independentsoft.Exchange.ServiceRequestException
                            ' Only ServiceRequestException and WebException are caught per item,
                            ' so one bad appointment is skipped and the loop continues. Any other
                            ' exception leaves the method.
                            Log.Error("SRE LOOP GetAppointmentsFromMailbox: " & ex.Message.ToString())
                        Catch ex As System.Net.WebException
                            Log.Error("WE LOOP GetAppointmentsFromMailbox: " & ex.Message.ToString())
                        End Try
                    End If
                Next

                If res.IndexedPagingOffset >= res.TotalItemsInView Then
                    Exit Do
                Else
                    iPageOffset = res.IndexedPagingOffset
                End If
            Loop

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE GetAppointmentsFromMailbox: " & ex.Message.ToString())
            Throw New Exception(ex.Message.ToString())
        Catch ex As System.Net.WebException
            Log.Error("WE GetAppointmentsFromMailbox: " & ex.Message.ToString())
            Throw New Exception(ex.Message.ToString())
        End Try

        Return lReturn

    End Function


    ''' <summary>
    ''' Returns the Busy calendar events of sMailbox between startTime and endTime from a detailed
    ''' availability query. It tries ewsService first and falls back once to ewsDelegateService.
    ''' </summary>
    Public Function GetFreeBusy(ByVal sMailbox As String, startTime As DateTime, endTime As DateTime) As List(Of clsAppointmentReturn)
        Dim _ret As New List(Of clsAppointmentReturn)

        ' --- https://docs.microsoft.com/en-us/previous-versions/office/developer/exchange-server-2010/dd633690(v%3dexchg.80)

        Log.Debug("GetFreeBusy 1: " & sMailbox)

        ' toggleDelegate marks the second, delegate pass and stops the GoTo from repeating more
        ' than once.
        Dim toggleDelegate As Boolean = False

        Try

' The first pass uses ewsService. If it is Nothing or GetAvailability throws anything, control
' jumps back once with toggleDelegate set. On the second failure the empty list is returned.
IAGAIN:

            Dim mailbox As Independentsoft.Exchange.MailboxData = New MailboxData(sMailbox)
            ' The time zone is fixed to Central European, whatever the caller's dates were meant
            ' in.
            Dim timeZone As SerializableTimeZone = New SerializableTimeZone(StandardTimeZone.CentralEuropeanTimeZone)
            Dim freeBusyViewOptions As FreeBusyViewOptions = New FreeBusyViewOptions(startTime, endTime, FreeBusyViewType.Detailed)
            Dim _availabilityResponse As AvailabilityResponse = Nothing

            If toggleDelegate Then
                ' The shared modBase.gSettings.cWS instance is created on first need and reused
                ' afterwards.
                If modBase.gSettings.cWS Is Nothing Then
                    modBase.gSettings.cWS = New clsWebService(modBase.gSettings.GlobalSettings, False)
                End If

                ' If the delegate session cannot be opened, Exit Function returns Nothing rather
                ' than the empty list.
                If Not modBase.gSettings.cWS.InitSession2010Delegate(sMailbox) Then
                    Exit Function
                End If
            End If

            Try
                If Not toggleDelegate Then
                    If ewsService IsNot Nothing Then
                        _availabilityResponse = ewsService.GetAvailability(mailbox, timeZone, freeBusyViewOptions)
                    Else
                        toggleDelegate = True
                        GoTo IAGAIN
                    End If
                Else
                    ' The delegate pass queries ewsDelegateService of this instance.
                    _availabilityResponse = ewsDelegateService.GetAvailability(mailbox, timeZone, freeBusyViewOptions)
                End If

            Catch ex As Exception
                If toggleDelegate = False Then
                    toggleDelegate = True
                    GoTo IAGAIN
                Else
                    Return _ret
                End If
            End Try

            For iFbResponse = 0 To _availabilityResponse.FreeBusyResponses.Count - 1
                Dim view1 As FreeBusyView = _availabilityResponse.FreeBusyResponses(iFbResponse).FreeBusyView
                For iCalendarEvent = 0 To view1.CalendarEvents.Count - 1
                    Dim calendarEvent1 As CalendarEvent = view1.CalendarEvents(iCalendarEvent)
                    ' Only Busy events are kept; every other LegacyFreeBusy status is skipped.
                    If calendarEvent1.LegacyFreeBusyStatus = LegacyFreeBusy.Busy Then
                        Log.Debug("Subject = " & calendarEvent1.Subject)
                        Log.Debug("Location = " & calendarEvent1.Location)
                        Log.Debug("StartTime = " & calendarEvent1.StartTime.ToString)
                        Log.Debug("EndTime = " & calendarEvent1.EndTime.ToString)
                        Log.Debug("-----------------------------------------------------")

                        Dim clsa As New clsAppointmentReturn With {.Subject = calendarEvent1.Subject, .EndTime = calendarEvent1.EndTime, .StartTime = calendarEvent1.StartTime}
                        ' The ItemId carries only the event's Id, with no ChangeKey.
                        Dim itmid As New ItemId With {.Id = calendarEvent1.Id}
                        clsa.ItemID = itmid
                        Dim lList As New List(Of String)
                        ' Categories holds a single entry, the status text, which is always the
                        ' Busy value here.
                        lList.Add(calendarEvent1.LegacyFreeBusyStatus.ToString)
                        clsa.Categories = lList
                        _ret.Add(clsa)
                    End If
                Next
            Next

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            ' Failures of GetAvailability are handled by the retry above, so this reaches only
            ' errors raised elsewhere in the block, such as opening the delegate session or
            ' reading the response.
            Log.Error("SRE GetFreeBusy: " & ex.Message.ToString())
            Throw New Exception(ex.Message.ToString())
        Catch ex As System.Net.WebException
            Log.Error("WE GetFreeBusy: " & ex.Message.ToString())
            Throw New Exception(ex.Message.ToString())
        End Try

        Return _ret

    End Function

    ''' <summary>
    ''' Lists the Task items in the Tasks folder of sMailbox as clsTasks with subject, start date,
    ''' due date and owner.
    ''' </summary>
    Public Function GetTasksFromMailbox(ByVal sMailbox As String) As List(Of clsTasks)
        Dim _ret As New List(Of clsTasks)

        Try
            Log.Debug("GetTasksFromMailbox")
            Dim mb As New Independentsoft.Exchange.Mailbox(sMailbox)

            Dim StandardViewID As New StandardFolderId(StandardFolder.Tasks, mb)

            ' A single FindItem call with no restriction and no paging view is made, so only the
            ' items returned by that one response are read.
            Dim res As FindItemResponse = ewsService.FindItem(StandardViewID)

            For i As Integer = 0 To res.Items.Count - 1
                If TypeOf res.Items(i) Is Independentsoft.Exchange.Task Then
                    Dim clstask As New clsTasks

                    Dim appItem As Independentsoft.Exchange.Task = DirectCast(res.Items(i), Independentsoft.Exchange.Task)

                    Log.Debug("Subject = " & appItem.Subject)
                    Log.Debug("StartTime = " & appItem.StartDate)
                    Log.Debug("EndTime = " & appItem.DueDate)
                    Log.Debug("Owner = " & appItem.Owner)
                    Log.Debug("Body Preview = " & appItem.BodyPlainText)
                    Log.Debug("----------------------------------------------------------------")

                    clstask.Subject = appItem.Subject
                    clstask.StartDate = appItem.StartDate
                    clstask.DueDate = appItem.DueDate
                    clstask.Owner = appItem.Owner

                    _ret.Add(clstask)
                End If
            Next

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE GetTasksFromMailbox: " & ex.Message.ToString())
            Throw New Exception(ex.Message.ToString())
        Catch ex As System.Net.WebException
            Log.Error("WE GetTasksFromMailbox: " & ex.Message.ToString())
            Throw New Exception(ex.Message.ToString())
        End Try

        Return _ret

    End Function

    ''' <summary>
    ''' Looks under the message folder root of sMailbox for a folder whose display name equals
    ''' WlbFolderName and returns its FolderId, or Nothing.
    ''' </summary>
    Private Function GetWLBFolderID(sMailbox As String) As FolderId

        Try

            Dim mb As New Independentsoft.Exchange.Mailbox(sMailbox)
            Dim StandardViewID As New StandardFolderId(StandardFolder.MessageFolderRoot, mb)

            Dim nameQ As New IsEqualTo(FolderPropertyPath.DisplayName, WlbFolderName)

            Dim frr As FindFolderResponse = ewsService.FindFolder(StandardViewID, FolderPropertyPath.AllPropertyPaths, nameQ)
            For i As Integer = 0 To frr.Folders.Count - 1
                Log.Debug(frr.Folders(i).DisplayName)
                Log.Debug(frr.Folders(i).FolderClass)
                Log.Debug(frr.Folders(i).CreationTime)
                Log.Debug(frr.Folders(i).FolderId)
                Log.Debug(frr.Folders(i).IsHidden)
                Log.Debug("----------------------------------------------------------")
                ' The loop returns at the first folder, so with several matches only the first
                ' found is used.
                Return frr.Folders(i).FolderId
            Next

        Catch ex As Independentsoft.Exchange.ServiceRequestException
            ' ServiceRequestException and WebException are logged and lead to Nothing, the same
            ' result as no match; other exceptions reach the caller.
            Log.Error("SRE-Error: " & ex.Message)
        Catch ex As System.Net.WebException
            Log.Error("Error: " & ex.Message)
        End Try

        Return Nothing

    End Function

End Class
