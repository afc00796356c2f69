' Detects calendar clashes for a proposed absence and removes a named inbox rule through an
' Independentsoft.Exchange service. The public conflict methods run four restriction searches on
' the calendar of the mailbox in gSettings.GlobalSettings.EWSMail in a fixed order: Inner, Outer,
' Left, Right. They strip the proposal's own item from each result and stop at the first non-empty
' list, and the recurrence variant repeats this for each occurrence. Each search only sees items
' whose subject starts with the given SAMAccountName. Rule deletion runs its handler through an
' asynchronous delegate and waits up to 50 seconds; on timeout it records the mailbox in
' NotCompletedUsersDelete and gSettings.ErrorMessages.
Imports System.Collections.Generic
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.DirectoryServices
Imports System.Runtime.CompilerServices
Imports Independentsoft.Exchange
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Threading
Imports System.Web.Services.Protocols
Imports System.Web

Imports galnetix.modBase
Imports galnetix.modFunc
Imports System.Runtime.Remoting.Messaging

Partial Public Class clsWebService

#Region "DECLARES"

#End Region

    ''' <summary>
    ''' Checks the occurrences of the appointment ExchangeID in order. Returns as soon as an
    ''' occurrence has an Inner, Outer, Left or Right conflict other than itself.
    ''' </summary>
    Public Function Service_Appointment_GetConflicts_For_Reccurrence(ByVal ExchangeID As String) As List(Of UserPropertiesInfo)
        ' The Try wraps everything, so any failure reaches the caller as a plain System.Exception
        ' that keeps only the message. That includes a NullReferenceException when the occurrence
        ' lookup returns Nothing.
        Try
            ' InitServiceMailbox runs before the occurrence lookup and before any of the four
            ' searches.
            InitServiceMailbox()
            ' o holds the occurrences for ExchangeID. If it is empty the loop never runs, o(0) is
            ' never read, and the new empty list is returned.
            Dim o = Service_Appointments_Get_by_ItemID(ExchangeID)
            Dim appOccurrences = New List(Of UserPropertiesInfo)
            For i = 0 To o.Count - 1
                Dim obj = o(i)
                ' o(0).From is the reference start, and the scan stops at the first occurrence
                ' ending more than eleven months after it. For example, with a first From of 1 Jan
                ' 09:00, an occurrence ending 2 Dec passes 1 Dec 09:00 and ends the scan.
                If o(i).To > o(0).From.AddMonths(11) Then
                    ' Returns the list as the previous occurrence left it, which is
                    ' empty.
                    Return appOccurrences
                End If
                '1. INSIDE, search for space inside the occurrence time range
                '   EWS does not support recurrence detection, so you need to find all the appointments in that range
                appOccurrences = Service_Appointment_GetConflicts_Inner(obj)
                '   Remove the conflicting item with same exchangeId as the master one 
                Dim index = -1
                ' Only the first item matching the series MasterKey is removed, so a second item
                ' with the same ID would stay and count as a conflict.
                For j = 0 To appOccurrences.Count - 1
                    If appOccurrences(j).ExchangeID = obj.MasterKey Then
                        index = j
                        Exit For
                    End If
                Next
                If index > -1 Then
                    appOccurrences.RemoveAt(index)
                End If
                '   Remove the conflicting item with same exchangeId as the current
                index = -1
                ' The occurrence's own ExchangeID is removed after the MasterKey pass. A list
                ' holding only the series master and this occurrence therefore ends up empty.
                For j = 0 To appOccurrences.Count - 1
                    If appOccurrences(j).ExchangeID = obj.ExchangeID Then
                        index = j
                        Exit For
                    End If
                Next
                If index > -1 Then
                    appOccurrences.RemoveAt(index)
                End If
                ' An empty Inner result moves on to the Outer search. Any remaining item ends the
                ' whole method, so later occurrences are not checked.
                If appOccurrences.Count = 0 Then
                    '2. OUTER, search for space inside the occurrence time range
                    appOccurrences = gSettings.cWS.Service_Appointment_GetConflicts_Outer(obj)
                Else
                    Return appOccurrences
                End If
                '   Remove the conflicting item with same exchangeId as the master one 
                index = -1
                ' The same two removals follow each later search, because the series master and
                ' the occurrence itself can match their own time range.
                For j = 0 To appOccurrences.Count - 1
                    If appOccurrences(j).ExchangeID = obj.MasterKey Then
                        index = j
                        Exit For
                    End If
                Next
                If index > -1 Then
                    appOccurrences.RemoveAt(index)
                End If
                '   Remove the conflicting item with same exchangeId as the current
                index = -1
                For j = 0 To appOccurrences.Count - 1
                    If appOccurrences(j).ExchangeID = obj.ExchangeID Then
                        index = j
                        Exit For
                    End If
                Next
                If index > -1 Then
                    appOccurrences.RemoveAt(index)
                End If
                ' Left runs only when Inner and Outer both came back empty after filtering.
                If appOccurrences.Count = 0 Then
                    '3. LEFT, search for space inside the occurrence time range
                    appOccurrences = gSettings.cWS.Service_Appointment_GetConflicts_Left(obj)
                Else
                    Return appOccurrences
                End If
                '   Remove the conflicting item with same exchangeId as the master one 
                index = -1
                For j = 0 To appOccurrences.Count - 1
                    If appOccurrences(j).ExchangeID = obj.MasterKey Then
                        index = j
                        Exit For
                    End If
                Next
                If index > -1 Then
                    appOccurrences.RemoveAt(index)
                End If
                '   Remove the conflicting item with same exchangeId as the current
                index = -1
                For j = 0 To appOccurrences.Count - 1
                    If appOccurrences(j).ExchangeID = obj.ExchangeID Then
                        index = j
                        Exit For
                    End If
                Next
                If index > -1 Then
                    appOccurrences.RemoveAt(index)
                End If
                ' Right is the last search for this occurrence.
                If appOccurrences.Count = 0 Then
                    '4. Right, search for space inside the occurrence time range
                    appOccurrences = gSettings.cWS.Service_Appointment_GetConflicts_Right(obj)
                Else
                    Return appOccurrences
                End If
                '   Remove the conflicting item with same exchangeId as the master one 
                index = -1
                For j = 0 To appOccurrences.Count - 1
                    If appOccurrences(j).ExchangeID = obj.MasterKey Then
                        index = j
                        Exit For
                    End If
                Next
                If index > -1 Then
                    appOccurrences.RemoveAt(index)
                End If
                '   Remove the conflicting item with same exchangeId as the current
                index = -1
                For j = 0 To appOccurrences.Count - 1
                    If appOccurrences(j).ExchangeID = obj.ExchangeID Then
                        index = j
                        Exit For
                    End If
                Next
                If index > -1 Then
                    appOccurrences.RemoveAt(index)
                End If
                ' A non-empty Right result returns at once. An empty one lets the loop go on to
                ' the next occurrence with an empty list.
                If appOccurrences.Count > 0 Then
                    Return appOccurrences
                End If
            Next
            ' Reached only when every occurrence in range was free, so the list is empty here.
            Return appOccurrences
        Catch ex As ServiceRequestException
            ' ServiceRequestException is logged with the SRE prefix before being rewrapped; other
            ' exceptions are rewrapped without logging here.
            Log.Error("SRE: " & ex.Message)
            Throw New System.Exception(ex.Message.ToString)
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message.ToString)
        End Try
    End Function

    '************************************************************************************
    '*** FIND MEETING INSIDE INTERVAL        e.g.  ***
    '*** EXISTING MEETING  14:00 - 15:00           ***
    '*** PROPOSAL:         13:00 - 16:00           ***
    '*** ALSO INCLUDES MATCHES LIKE:    
    '*** PROPOSAL(FullDay):         00:00 - 23:59           ***
    '************************************************************************************
    Public Function Service_Appointment_GetConflicts(ByVal xApp As UserPropertiesInfo) As List(Of UserPropertiesInfo)
        ' Uses the same Inner, Outer, Left, Right order as the recurrence method, but for a single
        ' proposal. Each result is filtered only by xApp.ExchangeID, with no MasterKey pass, and
        ' the first non-empty list is returned.
        Try
            InitServiceMailbox()
            '1. INSIDE, search for space inside the occurrence time range
            Dim appointments = Service_Appointment_GetConflicts_Inner(xApp)
            '   Remove the conflicting item with same exchangeId as the master one 
            Dim index = -1
            ' Removes only the first item carrying the proposal's own ExchangeID, so an existing
            ' proposal is not reported as clashing with itself.
            For i = 0 To appointments.Count - 1
                If appointments(i).ExchangeID = xApp.ExchangeID Then
                    index = i
                    Exit For
                End If
            Next
            If index > -1 Then
                appointments.RemoveAt(index)
            End If
            ' Any item left after filtering is returned as the conflict list and skips the
            ' remaining searches.
            If appointments.Count = 0 Then
                '2. OUTER
                appointments = gSettings.cWS.Service_Appointment_GetConflicts_Outer(xApp)
            Else
                Return appointments
            End If
            '   Remove the conflicting item with same exchangeId as the master one 
            index = -1
            For i = 0 To appointments.Count - 1
                If appointments(i).ExchangeID = xApp.ExchangeID Then
                    index = i
                    Exit For
                End If
            Next
            If index > -1 Then
                appointments.RemoveAt(index)
            End If
            If appointments.Count = 0 Then
                '3. LEFT, meeting START at InterVal
                appointments = gSettings.cWS.Service_Appointment_GetConflicts_Left(xApp)
            Else
                Return appointments
            End If
            '   Remove the conflicting item with same exchangeId as the master one 
            index = -1
            For i = 0 To appointments.Count - 1
                If appointments(i).ExchangeID = xApp.ExchangeID Then
                    index = i
                    Exit For
                End If
            Next
            If index > -1 Then
                appointments.RemoveAt(index)
            End If
            If appointments.Count = 0 Then
                '4. RIGHT, meeting ENDS at InterVal
                appointments = gSettings.cWS.Service_Appointment_GetConflicts_Right(xApp)
            Else
                Return appointments
            End If
            '   Remove the conflicting item with same exchangeId as the master one 
            index = -1
            For i = 0 To appointments.Count - 1
                If appointments(i).ExchangeID = xApp.ExchangeID Then
                    index = i
                    Exit For
                End If
            Next
            If index > -1 Then
                appointments.RemoveAt(index)
            End If
            ' The filtered Right result is returned whether or not it is empty. An empty list
            ' means none of the four searches found a clash.
            Return appointments
        Catch ex As ServiceRequestException
            Log.Error("SRE: " & ex.Message)
            Throw New System.Exception(ex.Message.ToString)
        Catch ex As System.Exception
            Throw New System.Exception(ex.Message.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Inner search: finds appointments that start at or before xApp.From and end at or after one
    ''' day past xApp.To. For example, a proposal from 10 Mar 09:00 to 12 Mar 17:00 matches an item
    ''' running 9 Mar to 14 Mar. It does not match one ending 13 Mar 12:00, because the end bound is
    ''' 13 Mar 17:00.
    ''' </summary>
    Private Function Service_Appointment_GetConflicts_Inner(ByVal xApp As UserPropertiesInfo) As List(Of UserPropertiesInfo)
        Dim Appointments = New List(Of UserPropertiesInfo)
        ' The calendar searched belongs to the mailbox configured in
        ' gSettings.GlobalSettings.EWSMail; the user is picked out only by subject.
        Dim oEWSMail = New Mailbox(gSettings.GlobalSettings.EWSMail)
        Dim oCalendarFolderId = New StandardFolderId(StandardFolder.Calendar, oEWSMail)
        'Perform multiple conditions search
        Try
            Dim StartBeforeRestriction = New IsLessThanOrEqualTo(AppointmentPropertyPath.StartTime, xApp.From)
            Dim EndAfterRestriction = New IsGreaterThanOrEqualTo(AppointmentPropertyPath.EndTime, (xApp.To.AddDays(1)))
            ' Prefixed containment with IgnoreCase keeps only items whose subject begins with
            ' xApp.SAMAccountName, in any letter case.
            Dim OoofSubjectRestriction = New Contains(ItemPropertyPath.Subject, xApp.SAMAccountName, ContainmentMode.Prefixed, ContainmentComparison.IgnoreCase)
            ' An item must meet all three restrictions to be returned.
            Dim AndRestriction = New [And](StartBeforeRestriction, EndAfterRestriction, OoofSubjectRestriction)
            Dim findItemResponse As FindItemResponse = myServiceService.FindItem(oCalendarFolderId, AppointmentPropertyPath.AllPropertyPaths, AndRestriction)
            Dim i As Integer
            For i = 0 To findItemResponse.Items.Count - 1
                ' Items in the response that are not appointments are skipped.
                If TypeOf findItemResponse.Items(i) Is Appointment Then
                    Dim appInfo = New UserPropertiesInfo()
                    Dim appointment As Appointment = CType(findItemResponse.Items(i), Appointment)
                    ' The item's subject, not an account name, is stored in SAMAccountName for
                    ' each found appointment.
                    appInfo.SAMAccountName = appointment.Subject
                    appInfo.From = appointment.StartTime
                    appInfo.To = appointment.EndTime
                    ' Example: an all-day item on 5 Mar is stored as 5 Mar 00:00 to 6 Mar 00:00,
                    ' and To becomes 5 Mar 00:00. The server query itself still compared the
                    ' unadjusted EndTime.
                    If appointment.IsAllDayEvent Then
                        'FIX for ALLDAY MEETING (only)
                        'EndTime is "00:00" from "NextDay": 
                        'Just reduce it by one day
                        appInfo.To = appointment.EndTime.AddDays(-1)
                    End If
                    ' ItemId.Id is the value that callers compare against the proposal's
                    ' ExchangeID and MasterKey to drop self-matches.
                    appInfo.ExchangeID = appointment.ItemId.Id
                    Appointments.Add(appInfo)
                    Log.Debug("Subject = " & appointment.Subject)
                    Log.Debug("StartTime = " & appointment.StartTime)
                    Log.Debug("EndTime = " & appointment.EndTime)
                    ' The plain-text body of every match is written to the debug log.
                    Log.Debug("Body Preview = " & appointment.BodyPlainText)
                    Log.Debug("----------------------------------------------------------------")
                End If
            Next
            Return Appointments
        Catch ex As ServiceRequestException
            Log.Error("SRE: " & ex.Message)
            Throw New System.Exception(ex.Message.ToString)
        Catch ex As WebException
            Log.Error(ex.Message & "")
            Throw New System.Exception(ex.Message.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Outer search: finds appointments lying wholly inside the proposal, starting at or after
    ''' xApp.From and ending at or before xApp.To. For example, a proposal from 13:00 to 16:00
    ''' matches an existing item from 14:00 to 15:00.
    ''' </summary>
    Private Function Service_Appointment_GetConflicts_Outer(ByVal xApp As UserPropertiesInfo) As List(Of UserPropertiesInfo)
        Dim Appointments = New List(Of UserPropertiesInfo)
        Dim oEWSMail = New Mailbox(gSettings.GlobalSettings.EWSMail)
        Dim oCalendarFolderId = New StandardFolderId(StandardFolder.Calendar, oEWSMail)
        Try
            Dim StartBeforeRestriction = New IsGreaterThanOrEqualTo(AppointmentPropertyPath.StartTime, xApp.From)
            ' The end bound here is xApp.To exactly, without the extra day that the Inner search
            ' adds.
            Dim EndAfterRestriction = New IsLessThanOrEqualTo(AppointmentPropertyPath.EndTime, xApp.To)
            Dim OoofSubjectRestriction = New Contains(ItemPropertyPath.Subject, xApp.SAMAccountName, ContainmentMode.Prefixed, ContainmentComparison.IgnoreCase)
            Dim AndRestriction = New [And](StartBeforeRestriction, EndAfterRestriction, OoofSubjectRestriction)
            Dim findItemResponse = myServiceService.FindItem(oCalendarFolderId, AppointmentPropertyPath.AllPropertyPaths, AndRestriction)
            For i = 0 To findItemResponse.Items.Count - 1
                If TypeOf findItemResponse.Items(i) Is Appointment Then
                    Dim appInfo = New UserPropertiesInfo()

                    Dim appointment As Appointment = CType(findItemResponse.Items(i), Appointment)
                    appInfo.SAMAccountName = appointment.Subject
                    appInfo.From = appointment.StartTime
                    appInfo.To = appointment.EndTime
                    If appointment.IsAllDayEvent Then
                        'FIX for ALLDAY MEETING (only)
                        'EndTime is "00:00" from "NextDay": 
                        'Just reduce it by one day
                        appInfo.To = appointment.EndTime.AddDays(-1)
                    End If
                    appInfo.ExchangeID = appointment.ItemId.Id
                    Appointments.Add(appInfo)
                    Log.Debug("Subject = " & appointment.Subject)
                    Log.Debug("StartTime = " & appointment.StartTime)
                    Log.Debug("EndTime = " & appointment.EndTime)
                    Log.Debug("Body Preview = " & appointment.BodyPlainText)
                    Log.Debug("----------------------------------------------------------------")
                End If
            Next
            Return Appointments
        Catch ex As ServiceRequestException
            Log.Error("SRE: " & ex.Message)
            Throw New System.Exception(ex.Message.ToString)
        Catch ex As WebException
            Log.Error(ex.Message & "")
            Throw New System.Exception(ex.Message.ToString)
        End Try
    End Function

    '************************************************************************************
    '*** FIND MEETING AT START POSITION       e.g.  ***
    '*** PROPOSAL:         09:00 - 10:00              ***
    '*** EXISTING MEETING  09:00 - 09:15              ***
    '************************************************************************************
    Private Function Service_Appointment_GetConflicts_Left(ByVal xApp As UserPropertiesInfo) As List(Of UserPropertiesInfo)
        Dim Appointments = New List(Of UserPropertiesInfo)
        Dim oEWSMail = New Mailbox(gSettings.GlobalSettings.EWSMail)
        Dim oCalendarFolderId = New StandardFolderId(StandardFolder.Calendar, oEWSMail)
        Try
            ' Both bounds test StartTime, so any item starting inside the proposal (inclusive)
            ' matches, whatever its end. For a 09:00–10:00 proposal that includes 09:00–09:15,
            ' 10:00–10:30 and 09:30–11:00.
            Dim StartBeforeRestriction = New IsGreaterThanOrEqualTo(AppointmentPropertyPath.StartTime, xApp.From)
            Dim EndAfterRestriction = New IsLessThanOrEqualTo(AppointmentPropertyPath.StartTime, xApp.To)
            Dim OoofSubjectRestriction = New Contains(ItemPropertyPath.Subject, xApp.SAMAccountName, ContainmentMode.Prefixed, ContainmentComparison.IgnoreCase)
            Dim AndRestriction = New [And](StartBeforeRestriction, EndAfterRestriction, OoofSubjectRestriction)
            Dim findItemResponse = myServiceService.FindItem(oCalendarFolderId, AppointmentPropertyPath.AllPropertyPaths, AndRestriction)
            For i = 0 To findItemResponse.Items.Count - 1
                If TypeOf findItemResponse.Items(i) Is Appointment Then
                    Dim appInfo = New UserPropertiesInfo()

                    Dim appointment As Appointment = CType(findItemResponse.Items(i), Appointment)
                    appInfo.SAMAccountName = appointment.Subject
                    appInfo.From = appointment.StartTime
                    appInfo.To = appointment.EndTime
                    If appointment.IsAllDayEvent Then
                        'FIX for ALLDAY MEETING (only)
                        'EndTime is "00:00" from "NextDay": 
                        'Just reduce it by one day
                        appInfo.To = appointment.EndTime.AddDays(-1)
                    End If
                    appInfo.ExchangeID = appointment.ItemId.Id
                    Appointments.Add(appInfo)
                    Log.Debug("Subject = " & appointment.Subject)
                    Log.Debug("StartTime = " & appointment.StartTime)
                    Log.Debug("EndTime = " & appointment.EndTime)
                    Log.Debug("Body Preview = " & appointment.BodyPlainText)
                    Log.Debug("----------------------------------------------------------------")
                End If
            Next
            Return Appointments
        Catch ex As ServiceRequestException
            Log.Error("SRE: " & ex.Message)
            Throw New System.Exception(ex.Message.ToString)
        Catch ex As WebException
            Log.Error(ex.Message & "")
            Throw New System.Exception(ex.Message.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Right search: finds items whose EndTime lies between xApp.From and xApp.To inclusive, then
    ''' applies a further check on the adjusted end. For a 09:00–10:00 proposal, 09:45–10:00 and
    ''' 08:00–09:30 both match.
    ''' </summary>
    Private Function Service_Appointment_GetConflicts_Right(ByVal xApp As UserPropertiesInfo) As List(Of UserPropertiesInfo)
        '*** FIND MEETING AT END POSITION       e.g.  ***
        '*** PROPOSAL:         09:00 - 10:00              ***
        '*** EXISTING MEETING  09:45 - 10:00              ***
        Dim Appointments = New List(Of UserPropertiesInfo)
        Dim oEWSMail = New Mailbox(gSettings.GlobalSettings.EWSMail)
        Dim oCalendarFolderId = New StandardFolderId(StandardFolder.Calendar, oEWSMail)
        Try
            ' Both bounds test EndTime, so the item's start time plays no part in this query.
            Dim StartBeforeRestriction = New IsLessThanOrEqualTo(AppointmentPropertyPath.EndTime, xApp.To)
            Dim EndAfterRestriction = New IsGreaterThanOrEqualTo(AppointmentPropertyPath.EndTime, xApp.From)
            Dim OoofSubjectRestriction = New Contains(ItemPropertyPath.Subject, xApp.SAMAccountName, ContainmentMode.Prefixed, ContainmentComparison.IgnoreCase)
            Dim AndRestriction = New [And](StartBeforeRestriction, EndAfterRestriction, OoofSubjectRestriction)
            Dim findItemResponse = myServiceService.FindItem(oCalendarFolderId, AppointmentPropertyPath.AllPropertyPaths, AndRestriction)
            For i = 0 To findItemResponse.Items.Count - 1
                If TypeOf findItemResponse.Items(i) Is Appointment Then
                    Dim appInfo = New UserPropertiesInfo()

                    Dim appointment As Appointment = CType(findItemResponse.Items(i), Appointment)
                    appInfo.SAMAccountName = appointment.Subject
                    appInfo.From = appointment.StartTime
                    appInfo.To = appointment.EndTime
                    If appointment.IsAllDayEvent Then
                        'FIX for ALLDAY MEETING (only)
                        'EndTime is "00:00" from "NextDay": 
                        'Just reduce it by one day
                        appInfo.To = appointment.EndTime.AddDays(-1)
                    End If
                    appInfo.ExchangeID = appointment.ItemId.Id
                    ' This check uses To after the all-day adjustment, so an item the query
                    ' matched on its raw end can still be dropped. Example: for a proposal
                    ' starting 10 Mar 08:00, an all-day item on 10 Mar ends 11 Mar 00:00 and
                    ' passes the query. Its adjusted To of 10 Mar 00:00 is before 08:00, so it is
                    ' not added.
                    If appInfo.To >= xApp.From Then
                        Appointments.Add(appInfo)
                    End If
                    ' Every query match is logged, including ones the check above leaves out.
                    Log.Debug("Subject = " & appointment.Subject)
                    Log.Debug("StartTime = " & appointment.StartTime)
                    Log.Debug("EndTime = " & appointment.EndTime)
                    Log.Debug("Body Preview = " & appointment.BodyPlainText)
                    Log.Debug("----------------------------------------------------------------")
                End If
            Next
            Return Appointments
        Catch ex As ServiceRequestException
            Log.Error("SRE: " & ex.Message)
            Throw New System.Exception(ex.Message.ToString)
        Catch ex As WebException
            Log.Error(ex.Message & "")
            Throw New System.Exception(ex.Message.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Runs rule deletion for the given address with attachment forwarding off. The Boolean result
    ''' of DoWorkDelete is discarded, but a timeout exception from it still reaches the caller.
    ''' </summary>
    Public Sub Delete_Rule(ByVal sMailBox As String)
        Log.Debug("DeleteDelegate over BGW: " & sMailBox)

        Dim forwardInfo As New clsForwardInfo
        forwardInfo.Mail = sMailBox
        forwardInfo.ForwardInRuleAsAttachent = False
        DoWorkDelete(forwardInfo)
    End Sub

    Public Function DoWorkDelete(ByVal arg As clsForwardInfo) As Boolean

        Log.Debug("DoWorkDelete 1")
        ' worker stays Nothing if creating the delegate throws. The function then ends without a
        ' Return and yields the default False.
        Dim worker As WorkDelegateDelete = Nothing
        Try
            worker = New WorkDelegateDelete(AddressOf DoWorkHandlerDelete)
        Catch e As Exception
            Log.Debug("DoWorkDelete 2")
        End Try
        Log.Debug("DoWorkDelete 2")
        If worker IsNot Nothing Then
            ' BeginInvoke runs DoWorkHandlerDelete on a thread-pool thread. No callback or state
            ' is passed, so completion is checked only through result.
            Dim result As IAsyncResult = worker.BeginInvoke(arg, Nothing, Nothing)
            Log.Debug("DoWorkDelete 3")
            If Not result.IsCompleted Then
                Log.Debug("DoWorkDelete 4")
                ' Waits at most 50000 ms, which is 50 seconds; True exits the synchronization
                ' context before waiting.
                result.AsyncWaitHandle.WaitOne(50000, True)
                If Not result.IsCompleted Then
                    Log.Debug("DoWorkDelete 5")
                    ' On timeout the address goes into NotCompletedUsersDelete and
                    ' gSettings.ErrorMessages before the throw. The handler may still be running
                    ' and is not stopped.
                    NotCompletedUsersDelete.Add(arg.Mail)
                    Dim errorstring As String = "ERROR - Timeout DoWorkDelete CHECK/DELETE corrupt rules for user: " & arg.Mail
                    gSettings.ErrorMessages.Add(errorstring)
                    Throw New ApplicationException(errorstring)
                End If
            End If
            Log.Debug("DoWorkDelete X1")
            ' EndInvoke returns the handler's Boolean and rethrows any exception that escaped the
            ' handler.
            Return worker.EndInvoke(result)
        End If
    End Function

    ''' <summary>
    ''' Reads all rules through ewsService.GetRules and deletes each rule whose display name equals
    ''' CI-Out-of-Office-Manager, ignoring case. Returns True when the loop finishes or no rules
    ''' response came back. Returns False on a timeout while reading, when the address is listed in
    ''' NotCompletedUsers, or after a caught exception.
    ''' </summary>
    Private Function DoWorkHandlerDelete(ByVal arg As clsForwardInfo) As Boolean
        Log.Debug("DeleteDelegate 1")
        If arg.Mail = "user@company.example" Then
        End If
        Dim frR As GetRulesResponse = Nothing
        Try
            frR = ewsService.GetRules()
        Catch ex As TimeoutException
            Log.Debug("TIMEOUT DeleteDelegate Ex:" & ex.ToString)
            Exit Function
        End Try
        Try
            Log.Debug("DeleteDelegate 2")
            ' When NotCompletedUsersDelete exists and the address is in NotCompletedUsers, that
            ' entry is removed from NotCompletedUsers. False is then returned before any rule is
            ' touched.
            If NotCompletedUsersDelete IsNot Nothing Then
                If NotCompletedUsers.Contains(arg.Mail) Then
                    Log.Error("- EXIT, while READ impossible: " & arg.Mail)
                    NotCompletedUsers.Remove(arg.Mail)
                    Return False
                End If
            End If
            Dim RuleId As String = String.Empty
            ' A Nothing response is treated as nothing to delete, so True is returned.
            If frR Is Nothing Then
                Log.Debug("DoWorkHandlerDelete frR is nothing!: " & arg.Mail)
                Return True
            End If
            For i As Integer = 0 To frR.Rules.Count - 1
                Log.Debug("DeleteDelegate 3: " & frR.Rules.Count - 1)
                Dim Rule As Rule = frR.Rules(i)
                ' Both sides are lower-cased, so the match ignores case. Every rule with that name
                ' is deleted, not just the first.
                If Rule.DisplayName.ToLower = "CI-Out-of-Office-Manager".ToLower Then
                    Log.Debug("DeleteDelegate 4")
                    RuleId = Rule.Id
                    Log.Debug("Rule found ID: " & RuleId)
                    ' OutlookRuleBlobExists is a property of the whole response, so when it is
                    ' set, each matching rule is updated before deletion. A failure during that
                    ' update is only logged, and the delete still runs.
                    If frR.OutlookRuleBlobExists Then
                        Try
                            '' update the rule to get rid of this blob wonderland
                            Log.Debug("frR OutlookRuleBlobExists: " & Rule.DisplayName)
                            ewsService.UpdateRule(Rule, True)
                            Log.Debug("frR OutlookRuleBlob removed")
                        Catch ex As System.Exception
                            Log.Debug("DeleteDelegate OutlookRuleBlobExists Ex:" & ex.ToString)
                        End Try
                    End If

                    ' If DeleteRule throws, control jumps to the outer catch and the loop stops,
                    ' so any later matching rules remain in place.
                    ewsService.DeleteRule(RuleId)
                    Log.Debug("DeleteDelegate 5")
                End If
            Next
            Return True
        Catch ex As System.Exception
            Dim errorstring As String = "DeleteDelegate Ex: " & arg.Mail & " --- " & ex.ToString
            Log.Debug(errorstring)
            gSettings.ErrorMessages.Add(errorstring)
        End Try
    End Function

    ''' <summary>
    ''' Builds a request for the current ewsMailbox address and passes it to DoWork. Any exception
    ''' is logged at debug level and swallowed, in which case callers get Nothing.
    ''' </summary>
    Public Function RuleForwardingUser(ByVal bForwardInRuleAsAttachent As Boolean) As ForwardInfo
        Dim frI As ForwardInfo = Nothing
        Try
            Dim forwardInfo As New clsForwardInfo
            forwardInfo.Mail = ewsMailbox.EmailAddress
            forwardInfo.ForwardInRuleAsAttachent = bForwardInRuleAsAttachent
            frI = DoWork(forwardInfo)
        Catch ex As System.Exception
            Log.Debug("RuleForwardingUser Ex:" & ex.ToString)
        End Try
        Return frI
    End Function

End Class
