Imports System.Net
Imports Independentsoft.Exchange

Partial Public Class clsWebService

    ''' <summary>
    ''' The absences in the service calendar whose subject starts with sUserMail ("" = all users)
    ''' that end after today minus maxLoadBevoreMonth months and start before today plus
    ''' maxLoadAfterMonth months. Series are expanded and the list is sorted by From; for one user
    ''' only the newest maxLoadBevoreItems entries before today are kept, as in
    ''' Service_Appointments_GetOlder1Year.
    ''' </summary>
    Public Function Service_Appointments_Get(sUserMail As String) As List(Of UserPropertiesInfo)

        ' Runs before the Try, so an exception raised here reaches the caller without being logged
        ' or wrapped.
        InitServiceMailbox()

        Try
            ' EndTime at or after the lower bound and StartTime at or before the upper bound
            ' together keep every item that overlaps the window, including ones that began before
            ' it; Today is midnight, so with maxLoadBevoreMonth = 3 the bound is midnight three
            ' months back.
            Dim resFrom As New IsGreaterThanOrEqualTo(AppointmentPropertyPath.EndTime, Today.AddMonths(-gSettings.GlobalSettings.maxLoadBevoreMonth))
            Dim resTo As New IsLessThanOrEqualTo(AppointmentPropertyPath.StartTime, Today.AddMonths(gSettings.GlobalSettings.maxLoadAfterMonth))
            Dim res As Restriction
            If String.IsNullOrEmpty(sUserMail) Then
                res = New [And](resFrom, resTo)
            Else
                ' Prefixed matching also accepts longer subjects, so "ab" matches a subject "abc"
                ' as well as "ab".
                res = New [And](resFrom, resTo, New Contains(ItemPropertyPath.Subject, sUserMail, ContainmentMode.Prefixed, ContainmentComparison.IgnoreCase))
            End If

            ' With Date.MinValue..Date.MaxValue the window check in Service_Appointments_Find
            ' always passes, so only res filters; occurrences expanded from a series are all kept,
            ' even those outside the months above.
            Dim AppointmentList As List(Of UserPropertiesInfo) = Service_Appointments_Find(res, Date.MinValue, Date.MaxValue)

            ' Raised before sorting and trimming, while the list is still in read order.
            RaiseEvent ReadDone()

            AppointmentList.Sort(AddressOf CompareUserPropInfo)

            Dim cDelDone As Integer = 0
            Dim maxDelDone As Integer = gSettings.GlobalSettings.maxLoadBevoreItems
            ' A maxLoadBevoreItems of 0 turns the trimming off; it never applies to the all-users
            ' read.
            If Not String.IsNullOrEmpty(sUserMail) AndAlso maxDelDone <> 0 Then
                ' The list is sorted ascending, so walking from the end visits the newest entries
                ' first, and RemoveAt(i) never shifts an index still to be visited. With
                ' maxDelDone = 2 and past entries at 0..3: indices 3 and 2 are kept, 1 and 0
                ' removed.
                For i As Integer = AppointmentList.Count - 1 To 0 Step -1
                    If AppointmentList(i).From < Today Then
                        cDelDone = cDelDone + 1
                        If cDelDone > maxDelDone Then
                            AppointmentList.RemoveAt(i)
                        End If
                    End If
                Next
            End If

            Return AppointmentList

        Catch e As ServiceRequestException
            Log.Error("SRE: " & e.Message)
            ' Callers receive a plain Exception carrying only the message; exceptions of other
            ' types pass through unlogged.
            Throw New Exception(e.Message.ToString)
        Catch e As WebException
            Log.Error(e.Message & "")
            Throw New Exception(e.Message.ToString)
        End Try

    End Function

    ''' <summary>
    ''' The result of Service_Appointments_Get_DayView without a CalendarView: series masters carry
    ''' the dates of their first occurrence, so every item starting before the window's end is read,
    ''' series are expanded, and each entry is kept when it overlaps the window.
    ''' </summary>
    Public Function Service_Appointments_Get_DayView_SaveButSlow(ByVal fromDate As Date, ByVal toDate As Date) As List(Of UserPropertiesInfo)

        InitServiceMailbox()

        Try
            ' The same window as Service_Appointments_Get_DayView.
            fromDate = DateSerial(fromDate.Year, fromDate.Month, fromDate.Day)
            ' The end is pushed to 23:59:59 four days after toDate's day, so a toDate on day D
            ' gives a window ending at D+4 23:59:59; fromDate is cut to midnight.
            toDate = DateSerial(toDate.Year, toDate.Month, toDate.Day).AddHours(23).AddMinutes(59).AddSeconds(59).AddDays(4)

            ' Each series master found costs one extra read for itself plus one per occurrence, up
            ' to 50.
            Dim AppointmentsList As List(Of UserPropertiesInfo) = Service_Appointments_Find(New IsLessThanOrEqualTo(AppointmentPropertyPath.StartTime, toDate), fromDate, toDate)
            AppointmentsList.Sort(AddressOf CompareUserPropInfo)

            ' Unlike Service_Appointments_Get, ReadDone is raised after sorting.
            RaiseEvent ReadDone()
            Return AppointmentsList

        Catch e As ServiceRequestException
            Log.Error("SRE: " & e.Message)
            Throw New Exception(e.Message.ToString)
        Catch e As WebException
            Log.Error(e.Message & "")
            Throw New Exception(e.Message.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Reads the service calendar's appointments matching res in pages of 100, in the way of
    ''' Service_Appointments_GetOlder1Year: Location "x|category|notes|time zone", the comment
    ''' (HandleComment), series masters expanded into their occurrences with Switchfrom shifted by
    ''' the master's offset. An entry is kept when it overlaps windowFrom..windowTo (always when
    ''' windowTo is Date.MaxValue).
    ''' </summary>
    Private Function Service_Appointments_Find(res As Restriction, windowFrom As Date, windowTo As Date) As List(Of UserPropertiesInfo)

        Dim AppointmentList As New List(Of UserPropertiesInfo)
        ' Overlap is strict: an entry ending exactly at windowFrom, or starting exactly at
        ' windowTo, is dropped.
        Dim InWindow = Function(s As Date, e As Date) windowTo = Date.MaxValue OrElse (s < windowTo AndAlso e > windowFrom)

        Dim oDelStdFolder As StandardFolderId = New StandardFolderId(StandardFolder.Calendar, myServiceMailbox)
        Dim currentItemIndex As Integer = 0

        Do
            ' Reads 100 items starting at currentItemIndex; the index advances from the server's
            ' paging offset at the loop's end.
            Dim iview As New IndexedPageView(currentItemIndex, IndexBasePoint.Beginning, 100)
            ' Items come back only with the properties listed in propertyPaths.
            Dim itemsResponse As FindItemResponse = myServiceService.FindItem(oDelStdFolder, propertyPaths, res, iview)

            For i As Integer = 0 To itemsResponse.Items.Count - 1
                If TypeOf itemsResponse.Items(i) Is Appointment Then
                    Try
                        Dim oneApp As New UserPropertiesInfo
                        Dim app As Appointment = itemsResponse.Items(i)

                        ' Items without a Location are skipped entirely, series masters included.
                        If app.Location Is Nothing Then
                            Continue For
                        End If

                        ' Field 0 is ignored; each later field is read in its own Try, so a short
                        ' Location or a non-numeric category leaves that value at its default
                        ' instead of dropping the item. "x|3" gives CategoryID 3, with no notes
                        ' and no time zone.
                        Dim aVals() As String = app.Location.Split(CChar("|"))
                        Try
                            oneApp.CategoryID = CInt(aVals(1))
                        Catch ex As Exception

                        End Try
                        Try
                            oneApp.Notes = aVals(2)
                        Catch ex As Exception

                        End Try
                        Dim sUserTimeZoneFromSubject As String = String.Empty
                        Try
                            sUserTimeZoneFromSubject = aVals(3)
                        Catch ex As Exception

                        End Try

                        ' The fields set below override anything HandleComment put into them.
                        oneApp = HandleComment(app, oneApp)
                        oneApp.SAMAccountName = app.Subject
                        oneApp.From = app.StartTime
                        oneApp.To = app.EndTime
                        ' An all-day end is the next midnight; one all-day day 5 ends at day 6
                        ' 00:00 and becomes To = day 5 00:00.
                        If app.IsAllDayEvent Then
                            oneApp.To = app.EndTime.AddDays(-1)
                        End If
                        oneApp.ExchangeID = app.ItemId.Id
                        oneApp.IsReadComplete = False
                        ' Precedence: a non-UTC start time zone id (compared case-insensitively),
                        ' then field 3 of Location, then W. Europe Standard Time.
                        If app.StartTimeZone IsNot Nothing AndAlso app.StartTimeZone.Id.ToLower <> "tzone://microsoft/utc" Then
                            oneApp.UserTimezone = app.StartTimeZone.Id
                        ElseIf Not String.IsNullOrEmpty(sUserTimeZoneFromSubject) Then
                            Log.Debug("Service_Appointments_Get - Timezone set manually from sUserTimeZoneFromSubject")
                            oneApp.UserTimezone = sUserTimeZoneFromSubject
                        Else
                            Log.Debug("Service_Appointments_Get - Timezone set manually to W. Europe Standard Time")
                            oneApp.UserTimezone = "W. Europe Standard Time"
                        End If

                        If app.InstanceType = InstanceType.Master Then
                            ' The master is read again by id so its extended properties are
                            ' available; occurrence ids are built from its id and change key.
                            Dim appMaster As Appointment = Service_Get_Item_Appointment(itemsResponse.Items(i).ItemId)
                            Dim oeId As New OccurrenceItemId(appMaster.ItemId.Id, appMaster.ItemId.ChangeKey)

                            Dim Comment As String = String.Empty
                            ' The XML is split across the ten properties named in
                            ' myPropertyNames(0..9) and joined in order; missing ones throw and
                            ' are skipped.
                            For iExtProp = 0 To 9
                                Try
                                    Comment &= appMaster.ExtendedProperties(myPropertyNames(iExtProp)).Value
                                Catch ex As Exception
                                    'Mostly it is empty, so no error messages
                                End Try
                            Next
                            ' Without the master's XML, the entry read from the appointment
                            ' itself stands in for the master's data.
                            Dim aItemProp As UserPropertiesInfo = oneApp
                            If Not String.IsNullOrEmpty(Comment) Then aItemProp = xmlService_XmlToAppointment(Comment)

                            ' Minutes from the master's start date at TFrom to its Switchfrom.
                            Dim dtg As Date = aItemProp.From.Date
                            ' TFrom must be "H:M"; any other form throws here, and the outer Catch
                            ' drops the whole series.
                            If Not String.IsNullOrEmpty(aItemProp.TFrom) Then
                                Dim myTimeArr() As String = Split(aItemProp.TFrom, ":")
                                dtg = dtg.AddHours(CInt(myTimeArr(0))).AddMinutes(CInt(myTimeArr(1)))
                            End If
                            Dim dt1 As Date = aItemProp.Switchfrom.Date.AddHours(aItemProp.Switchfrom.Hour).AddMinutes(aItemProp.Switchfrom.Minute)
                            ' Seconds are dropped from Switchfrom. Master date day 1, TFrom 08:30
                            ' and Switchfrom day 3 10:00 give dtg day 1 08:30 and nTimediff 2970.
                            Dim nTimediff As Long = DateDiff(DateInterval.Minute, dtg, dt1)
                            Log.Debug("Service_Appointment_Get: MasterTimeDiff: " & nTimediff)

                            Dim bAtLeastOneAppoinmentAdded As Boolean = False
                            ' Occurrence indexes are 1-based; the first failing read ends the
                            ' expansion, so at most 50 occurrences are taken from any series.
                            For lCntMaster As Integer = 1 To 50
                                Try
                                    oeId.Index = lCntMaster
                                    ' Each occurrence gets its own copy of the entry read from the
                                    ' master, so list entries are separate objects.
                                    Dim currAppOcc As UserPropertiesInfo = DirectCast(oneApp.Clone, UserPropertiesInfo)
                                    Dim appOccurrence As Appointment = Service_Get_Item_Appointment(oeId)

                                    currAppOcc.From = appOccurrence.StartTime
                                    currAppOcc.To = appOccurrence.EndTime
                                    If appOccurrence.IsAllDayEvent Then
                                        currAppOcc.To = appOccurrence.EndTime.AddDays(-1)
                                    End If
                                    currAppOcc.ExchangeID = appOccurrence.ItemId.Id
                                    ' The change key stored is the master's, not the occurrence's.
                                    currAppOcc.ChangeKey = oeId.ChangeKey

                                    ' Reapplies the master's offset per occurrence: with nTimediff
                                    ' 2970 and TFrom 08:30, an occurrence on day 10 gets
                                    ' Switchfrom day 12 10:00.
                                    currAppOcc.Switchfrom = currAppOcc.From.Date.AddMinutes(nTimediff)
                                    If Not String.IsNullOrEmpty(currAppOcc.TFrom) Then
                                        Dim myTimeArr() As String = Split(currAppOcc.TFrom, ":")
                                        currAppOcc.Switchfrom = currAppOcc.Switchfrom.AddHours(CInt(myTimeArr(0))).AddMinutes(CInt(myTimeArr(1)))
                                    End If

                                    ' Set before the window check, so a series whose occurrences
                                    ' all fall outside the window adds nothing.
                                    bAtLeastOneAppoinmentAdded = True
                                    If InWindow(appOccurrence.StartTime, appOccurrence.EndTime) Then
                                        AppointmentList.Add(currAppOcc)
                                    End If
                                Catch ex As Exception
                                    Exit For
                                End Try
                            Next
                            ' The master entry itself is added only when not a single occurrence
                            ' could be read.
                            If bAtLeastOneAppoinmentAdded = False AndAlso InWindow(app.StartTime, app.EndTime) Then
                                AppointmentList.Add(oneApp)
                            End If

                        ElseIf InWindow(app.StartTime, app.EndTime) Then
                            AppointmentList.Add(oneApp)
                        End If
                    Catch ex As Exception
                        ' A failure on one item is logged and that item skipped; the remaining
                        ' items and pages are still read.
                        Log.Error("at Service_Appointments_Get: " & ex.Message)
                    End Try
                End If
            Next

            ' IndexedPagingOffset is where the next page starts; reading stops once it reaches the
            ' total. BgwInfo reports offset and total as progress.
            If itemsResponse.IndexedPagingOffset >= itemsResponse.TotalItemsInView Then
                Exit Do
            Else
                currentItemIndex = itemsResponse.IndexedPagingOffset
                RaiseEvent BgwInfo(itemsResponse.IndexedPagingOffset, itemsResponse.TotalItemsInView)
            End If
        Loop

        Return AppointmentList

    End Function

End Class
