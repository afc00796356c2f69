' Writes a user's out-of-office automatic replies into their mailbox settings through Microsoft
' Graph. It also maintains contacts in a service mailbox whose fileAs starts with "_ci-oof-cus_",
' each holding a semicolon-joined user list in its personal notes. Service_CUS_Create first calls
' Service_CUS_Delete to remove contacts matching the prefix plus the name, then adds one new
' contact. Service_CUS_Delete_olderThen pages through every prefixed contact and deletes those
' whose display name carries a date that is not newer than 30 days ago. Every method goes through
' the shared _mssService client, logs any exception and reports failure as False.
Imports System.ServiceModel
Imports System.Threading.Tasks
Imports Independentsoft.Exchange
Imports Microsoft.Graph
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Web.Script.Serialization
Imports System.Web.Http.Results

Partial Public Class clsMSGOoFService

#Region "Public Functions"

    ''' <summary>
    ''' Builds a fresh MailboxSettings object containing only the automatic-reply data and sends it
    ''' as a PATCH. Returns True only for a success status code, and False for any other status or
    ''' any exception.
    ''' </summary>
    Public Async Function UpdateUserOOFManagerMailBoxSettings(oofUser As OofUser) As Task(Of Boolean)
        Try
            Dim graphUser = New Microsoft.Graph.User()
            graphUser.MailboxSettings = New Microsoft.Graph.MailboxSettings()
            ' On the freshly created settings object both formats are empty, so these checks leave
            ' them Nothing and only the reply settings get filled in.
            If String.IsNullOrWhiteSpace(graphUser.MailboxSettings.DateFormat) Then
                graphUser.MailboxSettings.DateFormat = Nothing
            End If
            If String.IsNullOrWhiteSpace(graphUser.MailboxSettings.TimeFormat) Then
                graphUser.MailboxSettings.TimeFormat = Nothing
            End If

            graphUser.MailboxSettings.AutomaticRepliesSetting = New Microsoft.Graph.AutomaticRepliesSetting()
            graphUser.MailboxSettings.AutomaticRepliesSetting.ExternalReplyMessage = oofUser.OofSettings.ExternalReply.Message
            graphUser.MailboxSettings.AutomaticRepliesSetting.InternalReplyMessage = oofUser.OofSettings.InternalReply.Message
            ' The external audience is set to All whatever the input says.
            graphUser.MailboxSettings.AutomaticRepliesSetting.ExternalAudience = Microsoft.Graph.ExternalAudienceScope.All
            ' A state other than these three leaves Status and the schedule unset.
            Select Case oofUser.OofSettings.State
                Case OutOfOfficeState.Disabled
                    graphUser.MailboxSettings.AutomaticRepliesSetting.Status = Microsoft.Graph.AutomaticRepliesStatus.Disabled
                Case OutOfOfficeState.Enabled
                    graphUser.MailboxSettings.AutomaticRepliesSetting.Status = Microsoft.Graph.AutomaticRepliesStatus.AlwaysEnabled
                    graphUser.MailboxSettings.AutomaticRepliesSetting.ScheduledStartDateTime = New Microsoft.Graph.DateTimeTimeZone()
                    graphUser.MailboxSettings.AutomaticRepliesSetting.ScheduledEndDateTime = New Microsoft.Graph.DateTimeTimeZone()

                    ' oofSettingsInput.Duration bei .allDay hour=min=sec=0 new (.allDay erzeugt sowieso timezone UTC) 
                    ' somit wird aus 1.1.2021 0:00:00 1.1.2021 0:00:00 ! 
                    ' => EndDate soll immer um einen Tag verlängert werden .allDay
                    ' !!! somit aktuell das Enddatum genau um 1.Tag erweitert bis zum nächsten Tag 0:00:00 Uhr (also Mitternacht) !!!
                    Dim stTime = DateSerial(oofUser.OofSettings.Duration.StartTime.Year, oofUser.OofSettings.Duration.StartTime.Month, oofUser.OofSettings.Duration.StartTime.Day)
                    ' All-day mode drops the time of day. A start of 2021-01-05 14:30 becomes
                    ' midnight on 2021-01-05, and ToUniversalTime then shifts that local midnight
                    ' into UTC before it is formatted.
                    stTime = stTime.AddHours(0).AddMinutes(0)
                    graphUser.MailboxSettings.AutomaticRepliesSetting.ScheduledStartDateTime.DateTime = stTime.ToUniversalTime().ToString("o")
                    graphUser.MailboxSettings.AutomaticRepliesSetting.ScheduledStartDateTime.TimeZone = TimeZoneInfo.Utc.Id ' wurde sowieso schon in GraphAPI compliant umgewandelt
                    Dim edTime = DateSerial(oofUser.OofSettings.Duration.EndTime.Year, oofUser.OofSettings.Duration.EndTime.Month, oofUser.OofSettings.Duration.EndTime.Day)
                    edTime = edTime.AddHours(0).AddMinutes(0)
                    ' Extends the end to the next midnight so the last day is fully covered. An
                    ' end of 2021-01-07 10:00 becomes 2021-01-08 00:00, which is formatted as-is
                    ' without a UTC conversion.
                    edTime = edTime.AddDays(1)
                    graphUser.MailboxSettings.AutomaticRepliesSetting.ScheduledEndDateTime.DateTime = edTime.ToString("o")
                    graphUser.MailboxSettings.AutomaticRepliesSetting.ScheduledEndDateTime.TimeZone = TimeZoneInfo.Utc.Id ' wurde sowieso schon in GraphAPI compliant umgewandelt
                Case OutOfOfficeState.Scheduled
                    graphUser.MailboxSettings.AutomaticRepliesSetting.Status = Microsoft.Graph.AutomaticRepliesStatus.Scheduled
                    graphUser.MailboxSettings.AutomaticRepliesSetting.ScheduledStartDateTime = New Microsoft.Graph.DateTimeTimeZone()
                    graphUser.MailboxSettings.AutomaticRepliesSetting.ScheduledEndDateTime = New Microsoft.Graph.DateTimeTimeZone()

                    Dim stTime = DateSerial(oofUser.OofSettings.Duration.StartTime.Year, oofUser.OofSettings.Duration.StartTime.Month, oofUser.OofSettings.Duration.StartTime.Day)
                    ' Rebuilding from date plus hour and minute drops seconds, so 09:15:42 becomes
                    ' 09:15:00. The result is formatted without conversion but labelled with the
                    ' UTC zone id.
                    stTime = stTime.AddHours(oofUser.OofSettings.Duration.StartTime.Hour).AddMinutes(oofUser.OofSettings.Duration.StartTime.Minute)
                    graphUser.MailboxSettings.AutomaticRepliesSetting.ScheduledStartDateTime.DateTime = stTime.ToString("o") ' - aktuell Start der Nachricht um 1.1.1970. Darum stTime aus .Duration.StartTime.
                    graphUser.MailboxSettings.AutomaticRepliesSetting.ScheduledStartDateTime.TimeZone = TimeZoneInfo.Utc.Id ' wurde sowieso schon in GraphAPI compliant umgewandelt

                    Dim edTime = DateSerial(oofUser.OofSettings.Duration.EndTime.Year, oofUser.OofSettings.Duration.EndTime.Month, oofUser.OofSettings.Duration.EndTime.Day)
                    edTime = edTime.AddHours(oofUser.OofSettings.Duration.EndTime.Hour).AddMinutes(oofUser.OofSettings.Duration.EndTime.Minute)
                    graphUser.MailboxSettings.AutomaticRepliesSetting.ScheduledEndDateTime.DateTime = edTime.ToString("o") '- aktuell Ende der Nachricht um 1.1.1970. Darum edTime aus .Duration.EndTime.
                    graphUser.MailboxSettings.AutomaticRepliesSetting.ScheduledEndDateTime.TimeZone = TimeZoneInfo.Utc.Id ' wurde sowieso schon in GraphAPI compliant umgewandelt
            End Select

            ' Only the MailboxSettings part is serialized, so the PATCH body holds just those
            ' settings, addressed to users/{mail}/mailboxSettings.
            Dim contentUser As StringContent = Microsoft.Graph.SerializerExtentions.SerializeAsJsonContent(New Microsoft.Graph.Serializer(), graphUser.MailboxSettings)
            Dim requestUrl As String = _mssService.Users(oofUser.Mail).AppendSegmentToRequestUrl("mailboxSettings")
            Dim request As New HttpRequestMessage()
            request.Method = New HttpMethod("PATCH")
            request.RequestUri = New Uri(requestUrl)
            request.Content = contentUser
            ' Authentication must run before sending so the request carries the authorization
            ' header.
            Await _mssService.AuthenticationProvider.AuthenticateRequestAsync(request)
            ' .Result blocks the calling thread until the response arrives.
            Dim response = _mssService.HttpProvider.SendAsync(request).Result
            If response.IsSuccessStatusCode Then
                Return True
            End If
        Catch ex As Exception
            Log.Error(ex, "Failed to UpdateUserMailBoxSettings.")
        End Try
        Return False
    End Function


    ''' <summary>
    ''' Replaces any existing list of this name with one contact listing the given users. Returns
    ''' True once the contact is added.
    ''' </summary>
    Public Async Function Service_CUS_Create(ByVal userIdServiceMailbox As String, ByVal CUSName As String, ByVal users As List(Of String)) As Task(Of Boolean)
        Try
            Try
                ' The delete matches by prefix, so a name like "team" also removes contacts for
                ' "team2". A False result from the delete does not stop creation; only a thrown
                ' exception returns False here.
                Dim bRet = Await Service_CUS_Delete(userIdServiceMailbox, CUSName)
            Catch ex As Exception
                Return False
            End Try
            Dim contactId = "_ci-oof-cus_" & CUSName & "@defaultdomain.com"
            Dim oCont = New Microsoft.Graph.Contact()
            ' Add the contact email addresses, which will cause the initials to be automatically generated.
            Dim lstEmailAddress = New List(Of Microsoft.Graph.EmailAddress) From {
                New Microsoft.Graph.EmailAddress() With {
                    .Address = contactId
                }
            }
            oCont.EmailAddresses = lstEmailAddress
            'Assign the remaining properties.
            oCont.GivenName = contactId
            oCont.FileAs = contactId
            Dim tempOutListOof As String = String.Empty
            ' Joins the users with semicolons and no trailing separator: ["a","b","c"] becomes
            ' "a;b;c", and an empty list leaves an empty string.
            For i As Integer = 0 To users.Count - 1
                tempOutListOof += users(i)
                If i < users.Count - 1 Then
                    tempOutListOof += ";"
                End If
            Next
            oCont.PersonalNotes = tempOutListOof

            ' Create the contact by calling AddAsync.
            Dim newContact As Microsoft.Graph.Contact = Await _mssService.Users(userIdServiceMailbox).Contacts.Request().AddAsync(oCont)
            Return True
        Catch ex As Exception
            Log.Error(ex, "Failed to Service_CUS_Create.")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns True even when individual deletions fail, because those errors are swallowed inside
    ''' the loop. False comes only from a failure of the query itself.
    ''' </summary>
    Public Async Function Service_CUS_Delete(ByVal userIdServiceMailbox As String, ByVal CUSName As String) As Task(Of Boolean)
        Try
            ' The filter matches any contact whose FileAs begins with the list prefix followed
            ' by the given text. Single
            ' quotes are doubled so the name stays one OData string literal: O'Neil becomes
            ' 'O''Neil'.
            Dim oContacts As IUserContactsCollectionPage = Await _mssService.Users(userIdServiceMailbox).Contacts.Request().Filter("startswith(fileAs, '_ci-oof-cus_" & Replace(CUSName, "'", "''") & "')").GetAsync()
            Dim sContactId = String.Empty
            ' Iterates only the page returned by this single GetAsync call; NextPageRequest is not
            ' followed here.
            For Each oContact As Microsoft.Graph.Contact In oContacts
                ' Writes each visited contact id to the console.
                Console.WriteLine(oContact.Id)
                sContactId = oContact.Id
                Try
                    Await _mssService.Users(userIdServiceMailbox).Contacts(sContactId).Request().DeleteAsync()
                Catch ex As Exception
                End Try
            Next
            Return True
        Catch ex As Exception
            Log.Error(ex, "Failed Service_TempOofUsers_Delete.")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Removes prefixed contacts older than 30 days by the date encoded in their display name,
    ''' using Today as the reference.
    ''' </summary>
    Public Async Function Service_CUS_Delete_olderThen(ByVal userIdServiceMailbox As String, ByVal iTime As Integer) As Task(Of Boolean)
        Try
            Dim oContRequest As IUserContactsCollectionRequest = _mssService.Users(userIdServiceMailbox).Contacts.Request().Filter("startswith(fileAs, '_ci-oof-cus_')")
            Dim oContacts As IUserContactsCollectionPage = oContRequest.GetAsync().Result
            Dim lstContacts As New List(Of Microsoft.Graph.Contact)(oContacts)
            ' Follows NextPageRequest until it is Nothing, so contacts from all pages are
            ' collected before any deletion starts.
            While oContacts.NextPageRequest IsNot Nothing
                oContacts = oContacts.NextPageRequest.GetAsync().Result
                lstContacts.AddRange(oContacts)
            End While
            Dim sContactId = String.Empty
            For Each oContact As Microsoft.Graph.Contact In lstContacts
                Console.WriteLine(oContact.Id)
                sContactId = oContact.Id
                Try
                    Dim oText As String = oContact.DisplayName
                    ' The contact built from an empty list name has no date in it and is deleted
                    ' unconditionally.
                    If oContact.DisplayName <> "_ci-oof-cus_@defaultdomain.com" Then
                        oText = oText.Substring(12, 8)
                        Dim dateCI = DateSerial(CInt(oText.Substring(4, 4)), CInt(oText.Substring(2, 2)), CInt(oText.Substring(0, 2)))
                        ' Contacts dated after Today minus 30 days are kept. Dates on or before
                        ' that point are deleted.
                        If dateCI > Today.AddDays(-30) Then
                            Continue For
                        End If
                    End If
                    Await _mssService.Users(userIdServiceMailbox).Contacts(sContactId).Request().DeleteAsync()
                Catch ex As Exception
                End Try
            Next
            Return True
        Catch ex As Exception
            Log.Error(ex, "Failed Service_TempOofUsers_Delete.")
        End Try
        Return False
    End Function

#End Region

End Class
