' Reads calendar items from the service mailbox through the Independentsoft Exchange client and
' turns them into UserPropertiesInfo records. A recurring master is expanded into one record per
' occurrence it can fetch. It also keeps a list of temporary out-of-office user names as XML in
' the body of a marker contact in the Contacts folder of the mailbox named by
' gSettings.GlobalSettings.EWSMail, with create, read and delete routines for that contact. Create
' always deletes any existing marker contacts before it writes a new one. Each public method calls
' InitServiceMailbox before it uses myServiceService.
Imports System.Globalization
Imports System.Net
Imports Independentsoft.Exchange
Imports Independentsoft.Exchange.Property
Imports Newtonsoft.Json.Linq

Partial Public Class clsWebService

#Region "Events"

#End Region

#Region "Datas"

#Region "Appointment"

#Region "Appointment Views"

    ''' <summary>
    ''' Builds the day-view list for a window that starts at midnight of fromDate's day and ends at
    ''' 23:59:59 four days after toDate's day. Appointments without a Location are skipped entirely.
    ''' If any exception escapes, the work is handed to
    ''' Service_Appointments_Get_DayView_SaveButSlow.
    ''' </summary>
    Public Function Service_Appointments_Get_DayView(ByVal fromDate As Date, ByVal toDate As Date) As List(Of UserPropertiesInfo)
        InitServiceMailbox()

        Dim AppointmentsList As New List(Of UserPropertiesInfo)

        Dim StandardFolderId As New StandardFolderId(StandardFolder.Calendar, myServiceMailbox)
        ' The caller's original dates are kept here because fromDate and toDate are reassigned
        ' below, and the slow fallback must receive the unwidened values.
        Dim MasterFrom = fromDate
        Dim MasterTo = toDate
        Try
            ' DateSerial drops the time of day, so the view starts at midnight.
            fromDate = DateSerial(fromDate.Year, fromDate.Month, fromDate.Day)

            Dim dEndDate As Date = DateSerial(toDate.Year, toDate.Month, toDate.Day)
            dEndDate = dEndDate.AddHours(23)
            dEndDate = dEndDate.AddMinutes(59)
            dEndDate = dEndDate.AddSeconds(59)
            ' Example: a toDate of day D at 15:30 becomes D at 23:59:59, and then D+4 at 23:59:59.
            toDate = dEndDate.AddDays(4)

            Dim calendarView As New CalendarView(fromDate, toDate)
            Dim responseCalendarView As FindItemResponse = myServiceService.FindItem(StandardFolder.Calendar, AppointmentPropertyPath.AllPropertyPaths, calendarView)

            For i As Integer = 0 To responseCalendarView.Items.Count - 1
                If TypeOf responseCalendarView.Items(i) Is Appointment Then
                    Dim api As New UserPropertiesInfo
                    Dim ap As Appointment = responseCalendarView.Items(i)

                    ' Location holds pipe-separated fields: segment 1 is the category ID, segment
                    ' 2 the notes and segment 3 a time zone name. Segment 0 is not read here.
                    If ap.Location IsNot Nothing Then
                        Dim aText As String()
                        Try
                            aText = ap.Location.Split("|"c)
                        Catch ex As Exception
                            Log.Debug("Error: Service_Appointments_Get_ForNow LOCATION is Nothing:" + ap.Subject)
                        End Try

                        ' Each segment is read in its own Try, so a missing segment or a
                        ' non-numeric category leaves that field at its default. Example: a
                        ' Location of "x|7" sets CategoryID to 7 and leaves the notes and time
                        ' zone unset.
                        Try
                            api.CategoryID = CInt(aText(1))
                        Catch ex As Exception

                        End Try
                        Try
                            api.Notes = aText(2)
                        Catch ex As Exception

                        End Try

                        Dim sUserTimeZoneFromSubject As String = String.Empty
                        Try
                            sUserTimeZoneFromSubject = aText(3)
                        Catch ex As Exception

                        End Try

                        ' HandleComment's result replaces api. The assignments below then
                        ' overwrite whatever it set for those same properties.
                        api = HandleComment(ap, api)
                        api.SAMAccountName = ap.Subject
                        api.From = ap.StartTime
                        api.To = ap.EndTime
                        ' For all-day items, To is moved back one day. Example: a one-day event
                        ' from D 00:00 to D+1 00:00 gets a To of D 00:00, which stays inside its
                        ' own day.
                        If ap.IsAllDayEvent Then
                            api.To = ap.EndTime.AddDays(-1)
                        End If
                        api.ExchangeID = ap.ItemId.Id
                        ' Time zone priority: the item's StartTimeZone unless it is UTC, then the
                        ' zone from Location segment 3, then W. Europe Standard Time.
                        If ap.StartTimeZone IsNot Nothing AndAlso ap.StartTimeZone.Id.ToLower <> "tzone://microsoft/utc" Then
                            api.UserTimezone = ap.StartTimeZone.Id
                        Else
                            If ap.StartTimeZone IsNot Nothing AndAlso ap.StartTimeZone.Id.ToLower = "tzone://microsoft/utc" Then
                                Log.Debug("Error: Service_Appointments_Get_For_Now - Timezone is tzone://Microsoft/Utc, now set manually")
                            End If
                            If Not String.IsNullOrEmpty(sUserTimeZoneFromSubject) Then
                                Log.Debug("Service_Appointments_Get_For_Now - Timezone set manually from sUserTimeZoneFromSubject: " & sUserTimeZoneFromSubject)
                                api.UserTimezone = sUserTimeZoneFromSubject
                            Else
                                Log.Debug("Service_Appointments_Get_For_Now - Timezone set manually to W. Europe Standard Time")
                                api.UserTimezone = "W. Europe Standard Time"
                            End If
                        End If
                        api.IsReadComplete = False
                        ' For a recurring master, the item is fetched again by its ID. Up to ten
                        ' extended properties named by myPropertyNames(0..9) are then concatenated
                        ' into one XML string, and any that are missing are skipped.
                        If ap.InstanceType = InstanceType.MasterAppointment Then
                            'IF MASTER so just set MasterTimeDifference for Occurrence
                            'Handle Master

                            Dim apMaster As Appointment = Service_Get_Item_Appointment(responseCalendarView.Items(i).ItemId)
                            Dim occId As New OccurrenceItemId(apMaster.ItemId.Id, apMaster.ItemId.ChangeKey)
                            Dim MasterXML As String = String.Empty
                            For ilocal As Integer = 0 To 9
                                Try
                                    MasterXML = MasterXML & CStr(apMaster.ExtendedProperties(myPropertyNames(ilocal)).Value)
                                Catch ex As Exception

                                End Try
                            Next

                            ' apiMaster starts as the same object as api. It is replaced only when
                            ' some XML was found.
                            Dim apiMaster As UserPropertiesInfo = api
                            'Read XML-Body
                            If Not String.IsNullOrEmpty(MasterXML) Then
                                apiMaster = modXMLHelperOoF.xmlService_XmlToAppointment(MasterXML)
                            End If
                            Dim sMasterTimeDiff As Long
                            ' sMaster is the master's Switchfrom truncated to the minute.
                            Dim sMaster As Date = DateSerial(apiMaster.Switchfrom.Year, apiMaster.Switchfrom.Month, apiMaster.Switchfrom.Day).AddHours(apiMaster.Switchfrom.Hour).AddMinutes(apiMaster.Switchfrom.Minute)
                            Dim sOccurr As Date = apiMaster.From
                            ' TFrom must have the form "hh:mm". A malformed value throws here and
                            ' ends in the slow fallback.
                            If Not String.IsNullOrEmpty(apiMaster.TFrom) Then
                                Dim myhelper() As String = Split(apiMaster.TFrom, ":")
                                Dim hh As Integer = CInt(myhelper(0))
                                Dim mm As Integer = CInt(myhelper(1))
                                sOccurr = New Date(apiMaster.From.Ticks).Date.AddHours(hh).AddMinutes(mm)
                            Else
                                sOccurr = New Date(apiMaster.From.Ticks).Date.AddHours(0).AddMinutes(0)
                            End If
                            ' Example: From on day D, TFrom "08:00" and Switchfrom D 07:30 give
                            ' sOccurr D 08:00 and sMasterTimeDiff -30.
                            sMasterTimeDiff = DateDiff(DateInterval.Minute, sOccurr, sMaster)
                            Log.Debug("Service_Appointment_GetForNow: MasterTimeDiff: " & sMasterTimeDiff)

                            Dim bOccurrFound As Boolean = False
                            'Handle OccurrenceItems
                            For I2 As Integer = 1 To 50
                                Try
                                    occId.Index = I2
                                    Dim apInfoNew As New UserPropertiesInfo
                                    apInfoNew = CType(api.Clone(), UserPropertiesInfo)
                                    Dim ap2 As Appointment = Service_Get_Item_Appointment(occId)
                                    apInfoNew.From = ap2.StartTime
                                    apInfoNew.To = ap2.EndTime
                                    If ap2.IsAllDayEvent Then
                                        apInfoNew.To = ap2.EndTime.AddDays(-1)
                                    End If

                                    apInfoNew.ExchangeID = ap2.ItemId.Id
                                    ' The change key comes from the master's item ID, not from the
                                    ' occurrence.
                                    apInfoNew.ChangeKey = occId.ChangeKey

                                    ' Switchfrom is the occurrence's date plus the master time
                                    ' difference plus the clone's TFrom. Example: occurrence date
                                    ' D2, difference -30 and TFrom "08:00" give D2 07:30.
                                    If Not String.IsNullOrEmpty(apInfoNew.TFrom) Then
                                        Dim myhelper() As String = Split(apInfoNew.TFrom, ":")
                                        Dim hh As Integer = CInt(myhelper(0))
                                        Dim mm As Integer = CInt(myhelper(1))

                                        Dim datTemp As Date
                                        datTemp = New Date(apInfoNew.From.Ticks).Date
                                        datTemp = datTemp.AddMinutes(sMasterTimeDiff)
                                        datTemp = datTemp.AddHours(hh)
                                        apInfoNew.Switchfrom = datTemp.AddMinutes(mm)
                                    Else
                                        Dim datTemp As Date
                                        datTemp = New Date(apInfoNew.From.Ticks).Date
                                        datTemp = datTemp.AddMinutes(sMasterTimeDiff)
                                        datTemp = datTemp.AddHours(0)
                                        apInfoNew.Switchfrom = datTemp.AddMinutes(0)
                                    End If

                                    If apInfoNew IsNot Nothing Then
                                        bOccurrFound = True
                                        AppointmentsList.Add(apInfoNew)
                                    End If
                                Catch ex As Exception
                                    Exit For
                                End Try
                            Next
                            ' If no occurrence could be read, the master's own record is added
                            ' once, so the series still shows up.
                            If Not bOccurrFound Then
                                AppointmentsList.Add(api)
                            End If
                        Else
                            If api IsNot Nothing Then AppointmentsList.Add(api)
                        End If
                    End If
                End If
            Next
            ' ReadDone is raised only on this success path. The fallback paths return without
            ' raising it here.
            RaiseEvent ReadDone()
            Return AppointmentsList

        Catch ex As ServiceRequestException
            gSettings.ErrorMessages.Add(ex.Message)
            Log.Error("Error SRE - Try it slow...: " & ex.Message)
            Return Service_Appointments_Get_DayView_SaveButSlow(MasterFrom, MasterTo)
        Catch ex As WebException
            gSettings.ErrorMessages.Add(ex.Message)
            Log.Error("Error WE - Try it slow..." & ex.Message)
            Return Service_Appointments_Get_DayView_SaveButSlow(MasterFrom, MasterTo)
        Catch ex As Exception
            gSettings.ErrorMessages.Add(ex.Message)
            Log.Error("Error EX - Try it slow..." & ex.Message)
            Return Service_Appointments_Get_DayView_SaveButSlow(MasterFrom, MasterTo)
        End Try

    End Function

#End Region

#End Region

#Region "User"

#Region "TempOofUsers"


    ''' <summary>
    ''' Replaces the stored temp-user list with the given names. The old marker contacts are deleted
    ''' first, then one new contact is created whose address, subject and surname equal the marker
    ''' string and whose plain-text body holds the XML.
    ''' </summary>
    Public Function Service_TempOofUsers_Create(ByVal users As Collections.Generic.SynchronizedCollection(Of String)) As Boolean
        Try
            Service_TempOofUsers_Delete()
        Catch ex As Exception
            ' If deletion throws, Exit Function returns the default False and no new contact is
            ' created.
            Exit Function
        End Try
        Try
            InitServiceMailbox()
            Dim Userinbox As New Mailbox(gSettings.GlobalSettings.EWSMail)

            Dim StandardFolderId = New StandardFolderId(StandardFolder.Contacts, Userinbox)
            Dim sSubject = "_ci-oof-temp-users@defaultdomain.com"
            Dim cont As New Contact With {
                .Email1Address = sSubject,
                .Subject = sSubject,
                .Surname = sSubject,
                .FileAsMapping = FileAsMapping.LastCommaFirst,
                .Email1Type = "SMTP"
            }

            ' The XML produced here is what Service_TempOofUsers_Read_All parses back from the
            ' contact body.
            Dim sXML As String = modXMLHelper.xmlService_TempOofUsersToXml(users)
            cont.Body = New Independentsoft.Exchange.Body(sXML) With {
                .Type = BodyType.Text
            }
            myServiceService.CreateItem(cont, StandardFolderId)
            Return True
        Catch ex As ServiceRequestException
            Log.Error("SRE: " & ex.Message)
            Throw New Exception(ex.Message.ToString)
        Catch ex As WebException
            Log.Error(ex.Message & "")
            Throw New Exception(ex.Message.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Finds contacts whose Email1Address equals the marker string and parses the stored XML back
    ''' into names. Returns an empty collection when no marker exists, and Nothing after a logged
    ''' ServiceRequestException or WebException.
    ''' </summary>
    Public Function Service_TempOofUsers_Read_All() As System.Collections.Generic.SynchronizedCollection(Of String)
        InitServiceMailbox()
        Dim Userinbox As New Mailbox(gSettings.GlobalSettings.EWSMail)
        Dim hUserinboxTarget = New StandardFolderId(StandardFolder.Contacts, Userinbox)
        Dim sSubject = "_ci-oof-temp-users@defaultdomain.com"
        Dim mRestriction As Independentsoft.Exchange.Restriction = New IsEqualTo(ContactPropertyPath.Email1Address, sSubject)

        Dim TempOofUsers As New Collections.Generic.SynchronizedCollection(Of String)

        Try
            Dim response As FindItemResponse = myServiceService.FindItem(hUserinboxTarget, ContactPropertyPath.AllPropertyPaths, mRestriction)

            For i As Integer = 0 To response.Items.Count - 1
                If TypeOf response.Items(i) Is Contact Then
                    ' Each match is loaded again by its ID and its plain-text body is parsed. With
                    ' several matches, the last one overwrites the earlier results.
                    TempOofUsers = modXMLHelper.xmlService_XmlToTempOofUsers(myServiceService.GetContact(response.Items(i).ItemId).BodyPlainText)
                End If
            Next

            Return TempOofUsers
        Catch ex As ServiceRequestException
            Log.Error("SRE: " & ex.Message)
        Catch ex As WebException
            Log.Error(ex.Message & "")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Hard-deletes every marker contact, paging through the matches 100 at a time. BgwInfo is
    ''' raised with the server's offset and total after each page that does not finish the view.
    ''' </summary>
    Public Sub Service_TempOofUsers_Delete()
        Try
            InitServiceMailbox()
            Dim Userinbox As New Mailbox(gSettings.GlobalSettings.EWSMail)

            Dim hUserinboxTarget = New StandardFolderId(StandardFolder.Contacts, Userinbox)
            Dim sSubject = "_ci-oof-temp-users@defaultdomain.com"
            Dim mRestriction As Independentsoft.Exchange.Restriction = New IsEqualTo(ContactPropertyPath.Email1Address, sSubject)

            Log.Debug("Service_TempOofUsers_Delete")

            Dim iOffset As Integer = 0
            While True
                Dim mPageView As Independentsoft.Exchange.IndexedPageView
                mPageView = New IndexedPageView(iOffset, IndexBasePoint.Beginning, 100)
                Dim response As FindItemResponse = myServiceService.FindItem(hUserinboxTarget, AppointmentPropertyPath.AllPropertyPaths, mRestriction, mPageView)
                Dim deletedCount As Integer = 0
                For i As Integer = 0 To response.Items.Count - 1
                    If TypeOf response.Items(i) Is Contact Then
                        myServiceService.DeleteItem(response.Items(i).ItemId, Independentsoft.Exchange.DeleteType.HardDelete)
                        deletedCount += 1
                    End If
                Next

                ' Stop once the offset reached the total. Otherwise report progress and continue
                ' from the server's offset less the items deleted.
                If response.IndexedPagingOffset >= response.TotalItemsInView Then
                    Exit While
                End If
                ' Deleted items shift the later ones forward, so the next request starts earlier
                ' by the number just removed. Example: offset 0, 100 deleted, server offset 100
                ' and total 250 give a next offset of 0, where the remaining 150 now sit.
                iOffset = response.IndexedPagingOffset - deletedCount
                RaiseEvent BgwInfo(response.IndexedPagingOffset, response.TotalItemsInView)
            End While

        Catch ex As ServiceRequestException
            Log.Error("SRE: " & ex.Message)
            Throw New Exception(ex.Message.ToString)
        Catch ex As Exception
            Throw New Exception(ex.Message.ToString)
        End Try
    End Sub


#End Region

#End Region

#End Region

#Region "V_1"
    ''' <summary>
    ''' Loads an appointment by Exchange ID and parses its body as XML into a UserPropertiesInfo. It
    ''' prefers BodyPlainText, falls back to Body.Text, and returns an empty record when neither
    ''' holds text.
    ''' </summary>
    Private Function Handle_Appointment_Version1(ByVal ExchangeID As String) As UserPropertiesInfo
        Log.Debug("OLD Appointment...  Convert to New... Service_Appointment_GetByExchangeID: 3")
        Dim apiX As UserPropertiesInfo

        Dim ap As Appointment = myServiceService.GetAppointment(ExchangeID)
        Log.Debug("Service_Appointment_GetByExchangeID: 4")


        If TypeOf ap.BodyPlainText Is String And ap.BodyPlainText IsNot Nothing Then
            apiX = modXMLHelperOoF.xmlService_XmlToAppointment(ap.BodyPlainText)
        ElseIf TypeOf ap.Body.Text Is String And ap.Body.Text IsNot Nothing Then
            apiX = modXMLHelperOoF.xmlService_XmlToAppointment(ap.Body.Text)
        Else
            apiX = New UserPropertiesInfo
        End If

        Return apiX
    End Function
#End Region

End Class
