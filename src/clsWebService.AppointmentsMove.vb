' Reads calendar appointments from the service mailbox and moves some of them, using the
' Independentsoft Exchange client. The move routine pages through calendar items whose subject
' begins with a user's mail address. It moves their appointments into a MovedByCI calendar folder
' and creates that folder when it is absent. The two readers turn appointments into
' UserPropertiesInfo entries by splitting the pipe-delimited Location field, choosing a time zone,
' and expanding recurring masters into up to fifty occurrences. The older-items reader also
' derives each occurrence's Switchfrom from the master's stored settings, then sorts and trims its
' list. The three service routines call InitServiceMailbox before touching myServiceService and
' myServiceMailbox, and paged reads report progress through the BgwInfo event.
Imports System.Security.Principal

Imports System.Net
Imports System.Web


Imports System.ServiceModel
Imports Telerik.Web.UI
Imports NLog

Imports HtmlToOpenXml '.dll version 2.3.3.2, Source: www.codeplex.com\html2openxml

Imports Independentsoft.Exchange

Imports System.ServiceModel.Description
Imports Newtonsoft.Json

Partial Public Class clsWebService

    ''' <summary>
    ''' Fills app from an appointment whose Comment starts with "V6|". Three flags and a forward
    ''' list come from the Comment, and eight more fields come from an {oofX:length}text block in
    ''' the plain-text body. Any other comment only marks app incomplete, and the same instance is
    ''' modified and returned.
    ''' </summary>
    Private Function HandleComment(appointment As Appointment, app As UserPropertiesInfo) As UserPropertiesInfo
        If String.IsNullOrEmpty(appointment.Comment) OrElse Not appointment.Comment.StartsWith("V6|") Then
            app.IsReadComplete = False
            Return app
        End If


        ' Fields 1-3 are parsed by CBool. A comment with fewer than four fields makes this
        ' indexing throw out of the method, since no handler surrounds it.
        Dim aParts() As String = appointment.Comment.Split(CChar("|"))

        Dim sKey As String = aParts(0)

        app.OutOfOffice = CBool(aParts(1))
        app.ForwardInfoOnly = CBool(aParts(2))
        app.ToMeToo = CBool(aParts(3))

        app.Forward = String.Empty
        ' Forward may itself contain pipes, so every field from index 4 on is rejoined with "|".
        ' For "V6|True|False|True|a|b", Forward becomes "a|b". With exactly four fields the loop
        ' does not run and Forward stays empty.
        For i = 4 To aParts.Length - 1
            app.Forward &= aParts(i)
            If i < aParts.Length - 1 Then
                app.Forward &= "|"
            End If
        Next

        ' Group 1 captures the announced length: one non-brace character followed by digits. Group
        ' 2 captures the text up to the next "{". Singleline lets that text span lines, and
        ' IgnoreCase accepts any letter case of oofX.
        Dim xpCrypted As New System.Text.RegularExpressions.Regex("\{oofX:([^\}]\d*)\}([^{]+)", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)
        Dim tmpMatch As System.Text.RegularExpressions.Match = xpCrypted.Match(appointment.BodyPlainText)


        ' A missing body block is only logged. The method still falls through and flags app as
        ' read complete, with the body fields left untouched.
        If Not tmpMatch.Success Then
            Log.Error("xmlServiceGetXmlFromCryptedString (RegEx) - Search Pattern ""{oofItemStart:123}xxx{oofItemEnd}"" not found.")
        Else
            ' This conversion sits outside the Try below, so a non-numeric first character in
            ' group 1 escapes as a format exception.
            Dim iLen As Integer = Convert.ToInt32(tmpMatch.Groups.Item(1).Value)

            ' Line feeds are widened to CR LF before the length check, so the stored length must
            ' count each line break as two characters. A body text of "ab", a line feed and "cd"
            ' passes only with a length of 6.
            Dim sItemText As String = tmpMatch.Groups.Item(2).Value.Replace(ControlChars.Lf, ControlChars.CrLf)

            ' A length mismatch is only logged, and none of the eight body fields are assigned.
            If iLen <> sItemText.Length Then
                Log.Error("xmlServiceGetXmlFromCryptedString (RegEx) - Supposed length does not match length of crypted string. Seems like values have been changed.")
            Else
                Try
                    ' Eight fields are expected: TFrom, TTo, Switchfrom, WLBActive, WLBStart,
                    ' WLBDeliver, Template and NoteXtnd. Fewer fields, or a date that is too
                    ' short, raise inside this Try.
                    Dim aParts2() As String = sItemText.Split(CChar("|"))

                    app.TFrom = aParts2(0)
                    app.TTo = aParts2(1)

                    Dim sSwitchfrom As String = aParts2(2)
                    ' Dates use a fixed DD.MM.YYYY HH:MM layout: characters 0-1 are the day, 3-4
                    ' the month, 6-9 the year, 11-12 the hour and 14-15 the minute. The separator
                    ' characters are never read. DateSerial receives the string parts and relies
                    ' on implicit numeric conversion.
                    app.Switchfrom = DateSerial(sSwitchfrom.Substring(6, 4), sSwitchfrom.Substring(3, 2), sSwitchfrom.Substring(0, 2)).AddHours(CInt(sSwitchfrom.Substring(11, 2))).AddMinutes(CInt(sSwitchfrom.Substring(14, 2)))

                    app.WLBActive = CBool(aParts2(3))

                    Dim sWLBStart As String = aParts2(4)
                    app.WLBStart = DateSerial(sWLBStart.Substring(6, 4), sWLBStart.Substring(3, 2), sWLBStart.Substring(0, 2)).AddHours(CInt(sWLBStart.Substring(11, 2))).AddMinutes(CInt(sWLBStart.Substring(14, 2)))

                    Dim sWLBDeliver As String = aParts2(5)
                    app.WLBDeliver = DateSerial(sWLBDeliver.Substring(6, 4), sWLBDeliver.Substring(3, 2), sWLBDeliver.Substring(0, 2)).AddHours(CInt(sWLBDeliver.Substring(11, 2))).AddMinutes(CInt(sWLBDeliver.Substring(14, 2)))

                    app.Template = aParts2(6)
                    app.NoteXtnd = aParts2(7)

                Catch ex As Exception
                    Log.Error("xmlServiceGetXmlFromCryptedString (RegEx) - crypted string could not get uncrypted.")
                    ' The replacement exception carries only the message text, so callers see
                    ' neither the original exception type nor its stack.
                    Throw New Exception(ex.Message.ToString)
                End Try
            End If
        End If

        ' Reached on every path past the "V6|" check, including both logged failures above.
        app.IsReadComplete = True

        Return app

    End Function

    ''' <summary>
    ''' Moves each appointment in the service calendar whose subject starts with sUserMail
    ''' (case-insensitive) into the MovedByCI folder. Returns False when the folder cannot be found
    ''' after creation, or on a ServiceRequestException or WebException, and True once all pages are
    ''' processed. Failures on single items are only logged.
    ''' </summary>
    Public Function Service_Appointments_Move(sUserMail As String) As Boolean

        InitServiceMailbox()

        Dim destFolderID As FolderId

        Dim oDelStdFolder As StandardFolderId = New StandardFolderId(StandardFolder.Calendar, myServiceMailbox)
        Try
            'Create Restriction Method 
            Dim resSUB As New Independentsoft.Exchange.Contains(Independentsoft.Exchange.ItemPropertyPath.Subject, sUserMail, ContainmentMode.Prefixed, ContainmentComparison.IgnoreCase)
            ' Start offset into the filtered view, advanced after each page by the paging step
            ' below.
            Dim currentItemIndex As Integer = 0

            Do
                ' Each request asks for at most 100 items, counted from the beginning of the view.
                Dim iview As New Independentsoft.Exchange.IndexedPageView(currentItemIndex, IndexBasePoint.Beginning, 100)
                Dim itemsResponse As Independentsoft.Exchange.FindItemResponse = myServiceService.FindItem(oDelStdFolder, propertyPaths, resSUB, iview)
                ' Reset on every page, so the folder is looked up again at the first appointment
                ' of each page.
                Dim bMoveFolderExist As Boolean = False
                Dim iMovedCount As Integer = 0

                For i As Integer = 0 To itemsResponse.Items.Count - 1
                    If TypeOf itemsResponse.Items(i) Is Independentsoft.Exchange.Appointment Then
                        Try
                            ' The folder is resolved lazily at the first appointment, so a run
                            ' that finds no appointments never creates it.
                            If Not bMoveFolderExist Then
                                Dim sMoveFolderName = "MovedByCI"
                                destFolderID = GetMoveFolderID(sMoveFolderName)
                                ' A found ID is confirmed with GetFolder before use. If GetFolder
                                ' returns Nothing, the flag stays False, this item is not moved,
                                ' and the lookup repeats for the next appointment.
                                If destFolderID IsNot Nothing Then
                                    If myServiceService.GetFolder(destFolderID) IsNot Nothing Then
                                        Log.Debug("Move Folder already exist")
                                        bMoveFolderExist = True
                                    End If
                                Else
                                    'Create New
                                    Dim destFolder As New Independentsoft.Exchange.Folder(sMoveFolderName, FolderClass.CalendarFolder)
                                    ' The folder is created under the message folder root and then
                                    ' found again by name, because the result of CreateFolder is
                                    ' not used for the ID.
                                    myServiceService.CreateFolder(destFolder, StandardFolder.MessageFolderRoot)
                                    destFolderID = GetMoveFolderID(sMoveFolderName)
                                    If destFolderID Is Nothing Then
                                        ' Failing to find the folder right after creating it ends
                                        ' the whole run with False. Items moved on earlier pages
                                        ' stay moved.
                                        Return False
                                    ElseIf myServiceService.GetFolder(destFolderID) IsNot Nothing Then
                                        Log.Debug("Move Folder already exist")
                                        bMoveFolderExist = True
                                    End If
                                End If
                            End If
                            If bMoveFolderExist Then
                                ' iMovedCount is incremented for the offset correction below.
                                Dim newApp = myServiceService.MoveItem(itemsResponse.Items(i).ItemId, destFolderID)

                                iMovedCount += 1
                                Dim newAppId As ItemId = newApp.Items(0).ItemId
                            End If
                        Catch ex As Exception
                            ' An error on one item is logged, and the loop continues with the next
                            ' item on the page.
                            Log.Error("Service_Appointments_Move: " & ex.Message)
                        End Try
                    End If
                Next

                ' The next start index is IndexedPagingOffset less the items moved out of the view.
                ' Paging ends once the offset reaches the
                ' total, and otherwise BgwInfo reports (offset, total) as progress.
                If itemsResponse.IndexedPagingOffset >= itemsResponse.TotalItemsInView Then
                    Exit Do
                Else
                    ' For example, a page that started at 0 and ends with offset 100 after 40
                    ' moves resumes at 60.
                    currentItemIndex = itemsResponse.IndexedPagingOffset - iMovedCount
                    RaiseEvent BgwInfo(itemsResponse.IndexedPagingOffset, itemsResponse.TotalItemsInView)
                End If
            Loop

            ' Exceptions other than the two caught types, such as a failure inside FindItem,
            ' propagate to the caller.
            Return True
        Catch e As ServiceRequestException
            Log.Error("SRE: " & e.Message)
            Return False
        Catch e As WebException
            Log.Error(e.Message & "")
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Collects calendar entries that start on or before today's midnight minus maxLoadBevoreMonth
    ''' months, as UserPropertiesInfo. Recurring masters are expanded into occurrences whose
    ''' Switchfrom is shifted the same way as the master's. The result is sorted by start and, when
    ''' sUserMail is not empty, trimmed to the newest maxLoadBevoreItems entries dated before today.
    ''' Request and web errors are logged and rethrown as plain exceptions.
    ''' </summary>
    Public Function Service_Appointments_GetOlder1Year(sUserMail As String) As List(Of UserPropertiesInfo)

        InitServiceMailbox()

        Dim AppointmentList As New List(Of UserPropertiesInfo)

        '--- X Months for loading appointment ----
        '-----------------------------------------


        'Lade Master Appointments
        Dim oDelStdFolder As StandardFolderId = New StandardFolderId(StandardFolder.Calendar, myServiceMailbox)
        Try
            'Lade Master Appointments
            Dim resDate As New Independentsoft.Exchange.IsLessThanOrEqualTo(Independentsoft.Exchange.AppointmentPropertyPath.StartTime, DateSerial(Today.Year, Today.Month, Today.Day).AddMonths(-gSettings.GlobalSettings.maxLoadBevoreMonth))

            ' The offset advances by the full page here, because no items leave the view while
            ' reading.
            Dim currentItemIndex As Integer = 0

            Do
                Dim iview As New Independentsoft.Exchange.IndexedPageView(currentItemIndex, IndexBasePoint.Beginning, 100)
                Dim itemsResponse As Independentsoft.Exchange.FindItemResponse = myServiceService.FindItem(oDelStdFolder, propertyPaths, resDate, iview)

                For i As Integer = 0 To itemsResponse.Items.Count - 1

                    If TypeOf itemsResponse.Items(i) Is Independentsoft.Exchange.Appointment Then
                        Try
                            'Master Records Loading
                            Dim oneApp As New UserPropertiesInfo
                            ' The TypeOf check above guarantees this assignment succeeds.
                            Dim app As Appointment = itemsResponse.Items(i)

                            ' Entries without a Location are skipped entirely and produce no list
                            ' entry.
                            If app IsNot Nothing AndAlso app.Location Is Nothing Then
                                Continue For
                            End If

                            ' Each Location field is read in its own empty Try, so missing or
                            ' non-numeric parts just leave the defaults. The fourth field is used
                            ' only as a time zone fallback.
                            Dim aVals() As String = app.Location.Split(CChar("|")) ' Ticket#2016022910000260
                            'SAMACCOUNTNAME|CATEGORYID|USERNOTE|SUBTITLE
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


                            ' The appointment subject, not the first Location field, becomes
                            ' SAMAccountName.
                            oneApp.SAMAccountName = app.Subject
                            oneApp.From = app.StartTime
                            oneApp.To = app.EndTime
                            ' For all-day events, To is stored one day before EndTime, making it
                            ' the last covered day rather than the following midnight.
                            If app.IsAllDayEvent Then
                                oneApp.To = app.EndTime.AddDays(-1)
                            End If
                            oneApp.ExchangeID = app.ItemId.Id
                            oneApp.IsReadComplete = False
                            ' Time zone priority: the appointment's StartTimeZone, unless it is
                            ' missing or the UTC identifier; then the fourth Location field; then
                            ' W. Europe Standard Time.
                            If app.StartTimeZone IsNot Nothing AndAlso app.StartTimeZone.Id.ToLower <> "tzone://microsoft/utc" Then
                                oneApp.UserTimezone = app.StartTimeZone.Id
                            Else
                                If app.StartTimeZone IsNot Nothing AndAlso app.StartTimeZone.Id.ToLower = "tzone://microsoft/utc" Then
                                    Log.Error("Service_Appointments_Get - Timezone is tzone://Microsoft/Utc, now set manually")
                                Else
                                    Log.Error("Service_Appointments_Get - Timezone is Nothing, now set manually")
                                End If
                                If Not String.IsNullOrEmpty(sUserTimeZoneFromSubject) Then
                                    Log.Debug("Service_Appointments_Get - Timezone set manually from sUserTimeZoneFromSubject")
                                    oneApp.UserTimezone = sUserTimeZoneFromSubject
                                Else
                                    Log.Debug("Service_Appointments_Get - Timezone set manually to W. Europe Standard Time")
                                    oneApp.UserTimezone = "W. Europe Standard Time"
                                End If
                            End If

                            If app.InstanceType = InstanceType.Master Then
                                Dim oeId As OccurrenceItemId
                                Dim appMaster As Appointment
                                ' The master is fetched again by its ID, and its ID and change key
                                ' seed the occurrence ID used in the expansion loop.
                                appMaster = Service_Get_Item_Appointment(itemsResponse.Items(i).ItemId)
                                oeId = New OccurrenceItemId(appMaster.ItemId.Id, appMaster.ItemId.ChangeKey)

                                Dim Comment As String = String.Empty
                                ' Ten extended properties, named by myPropertyNames(0) to (9), are
                                ' concatenated in order into one string. Missing properties are
                                ' skipped by the empty Catch.
                                For iExtProp = 0 To 9
                                    Try
                                        Comment &= appMaster.ExtendedProperties(myPropertyNames(iExtProp)).Value
                                    Catch ex As Exception
                                        'Mostly it is empty, so no error messages
                                    End Try
                                Next
                                Dim aItemProp As UserPropertiesInfo = oneApp
                                If Not String.IsNullOrEmpty(Comment) Then
                                    ' When all ten properties are empty, the entry read from the
                                    ' appointment itself stands in for the master's data.
                                    aItemProp = xmlService_XmlToAppointment(Comment)
                                End If

                                ' dt1 is the master's Switchfrom truncated to whole minutes.
                                Dim dt1 As DateTime = DateSerial(aItemProp.Switchfrom.Year, aItemProp.Switchfrom.Month, aItemProp.Switchfrom.Day)
                                dt1 = dt1.AddHours(aItemProp.Switchfrom.Hour)
                                dt1 = dt1.AddMinutes(aItemProp.Switchfrom.Minute)
                                ' dtg becomes the entry's start date at TFrom (given as "HH:MM"),
                                ' or at midnight when TFrom is empty.
                                Dim dtg As DateTime = aItemProp.From

                                If Not String.IsNullOrEmpty(aItemProp.TFrom) Then
                                    Dim myTimeArr() As String = Split(aItemProp.TFrom, ":")
                                    Dim myH As Integer = CInt(myTimeArr(0))
                                    Dim myM As Integer = CInt(myTimeArr(1))

                                    dtg = New DateTime(aItemProp.From.Ticks)
                                    dtg = dtg.Date
                                    dtg = dtg.AddHours(myH)
                                    dtg = dtg.AddMinutes(myM)

                                Else
                                    dtg = New DateTime(aItemProp.From.Ticks)
                                    dtg = dtg.Date
                                    dtg = dtg.AddHours(0)
                                    dtg = dtg.AddMinutes(0)
                                End If

                                ' nTimediff is the number of minutes from dtg to dt1, negative
                                ' when the switch comes earlier. With start date D, TFrom "08:00"
                                ' and a Switchfrom of 17:30 on the day before D, it is -870.
                                Dim nTimediff As Long = DateAndTime.DateDiff(Microsoft.VisualBasic.DateInterval.Minute, dtg, dt1)
                                Log.Debug("Service_Appointment_Get: MasterTimeDiff: " & nTimediff)

                                Dim bAtLeastOneAppoinmentAdded As Boolean = False


                                ' Occurrences are fetched by index 1 to 50. The first index that
                                ' cannot be fetched ends the loop, so at most 50 occurrences are
                                ' listed per master.
                                For lCntMaster As Integer = 1 To 50
                                    Try
                                        oeId.Index = lCntMaster
                                        Dim currAppOcc As New UserPropertiesInfo
                                        ' Each occurrence starts as a clone of oneApp. The
                                        ' Location fields and the time zone carry over, but of the
                                        ' master's parsed comment values only the Switchfrom
                                        ' offset does.
                                        currAppOcc = DirectCast(oneApp.Clone, UserPropertiesInfo)

                                        Dim appOccurrence As Appointment
                                        appOccurrence = Service_Get_Item_Appointment(oeId)

                                        currAppOcc.From = appOccurrence.StartTime
                                        currAppOcc.To = appOccurrence.EndTime
                                        If appOccurrence.IsAllDayEvent Then
                                            currAppOcc.To = appOccurrence.EndTime.AddDays(-1)
                                        End If
                                        currAppOcc.ExchangeID = appOccurrence.ItemId.Id
                                        ' This is the master's change key, because oeId was built
                                        ' from the master's ID and change key.
                                        currAppOcc.ChangeKey = oeId.ChangeKey


                                        ' Each occurrence keeps the master's offset: its own start
                                        ' date plus nTimediff minutes, plus the master's TFrom when
                                        ' set. With no TFrom, -30 gives 23:30 on the previous day.
                                        If Not String.IsNullOrEmpty(aItemProp.TFrom) Then
                                            Dim myTimeArr() As String = Split(aItemProp.TFrom, ":")
                                            Dim myH As Integer = CInt(myTimeArr(0))
                                            Dim myM As Integer = CInt(myTimeArr(1))

                                            ' Continuing the example above, an occurrence on day E
                                            ' gets E at midnight, minus 870 minutes, plus 8 hours.
                                            ' That is 17:30 on the day before E.
                                            currAppOcc.Switchfrom = New DateTime(currAppOcc.From.Ticks)
                                            currAppOcc.Switchfrom = currAppOcc.Switchfrom.Date
                                            currAppOcc.Switchfrom = currAppOcc.Switchfrom.AddMinutes(nTimediff)
                                            currAppOcc.Switchfrom = currAppOcc.Switchfrom.AddHours(myH)
                                            currAppOcc.Switchfrom = currAppOcc.Switchfrom.AddMinutes(myM)
                                        Else
                                            currAppOcc.Switchfrom = New DateTime(currAppOcc.From.Ticks)
                                            currAppOcc.Switchfrom = currAppOcc.Switchfrom.Date
                                            currAppOcc.Switchfrom = currAppOcc.Switchfrom.AddMinutes(nTimediff)
                                            currAppOcc.Switchfrom = currAppOcc.Switchfrom.AddHours(0)
                                            currAppOcc.Switchfrom = currAppOcc.Switchfrom.AddMinutes(0)
                                        End If

                                        If currAppOcc IsNot Nothing Then
                                            bAtLeastOneAppoinmentAdded = True
                                            AppointmentList.Add(currAppOcc)
                                        End If
                                    Catch ex As Exception
                                        Exit For
                                    End Try

                                Next
                                ' A master whose occurrences all fail to load is kept once as its
                                ' own entry, with Switchfrom left unset.
                                If bAtLeastOneAppoinmentAdded = False Then
                                    AppointmentList.Add(oneApp)
                                End If

                            Else
                                ' Entries that are not masters are added once, with Switchfrom
                                ' left at its default.
                                If oneApp IsNot Nothing Then
                                    AppointmentList.Add(oneApp)
                                End If

                            End If
                        Catch ex As Exception
                            ' A failing item is logged and skipped, and the other items on the
                            ' page still load.
                            Log.Error("at Service_Appointments_Get: " & ex.Message)
                        End Try
                    End If
                Next

                If itemsResponse.IndexedPagingOffset >= itemsResponse.TotalItemsInView Then
                    Exit Do
                Else
                    currentItemIndex = itemsResponse.IndexedPagingOffset
                    RaiseEvent BgwInfo(itemsResponse.IndexedPagingOffset, itemsResponse.TotalItemsInView)
                End If
            Loop

            ' ReadDone fires after all pages are read, before sorting and trimming.
            RaiseEvent ReadDone()

            ' Sorts ascending by From through CompareUserPropInfo. List.Sort is not stable, so
            ' entries with equal starts may appear in any order.
            AppointmentList.Sort(AddressOf CompareUserPropInfo)


            Dim cDelDone As Integer = 0
            Dim maxDelDone As Integer = gSettings.GlobalSettings.maxLoadBevoreItems

            ' In this method, sUserMail serves only as a switch for trimming. A limit of 0 also
            ' disables trimming.
            If Not String.IsNullOrEmpty(sUserMail) AndAlso maxDelDone <> 0 Then
                ' Walking from the newest entry back, entries dated before today are counted, and
                ' those beyond the limit are removed. With a limit of 3 and past entries at
                ' indices 0-5, indices 3-5 stay and 0-2 go. Expanded occurrences lying in the
                ' future are never counted.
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
            ' Only these two exception types are converted. The rethrown Exception keeps the
            ' message but loses the original type and stack.
            Throw New Exception(e.Message.ToString)
        Catch e As WebException
            Log.Error(e.Message & "")
            Throw New Exception(e.Message.ToString)
        End Try

    End Function
    ''' <summary>
    ''' Orders entries by From ascending for List.Sort. Returns -1 when x starts earlier, 1 when x
    ''' starts later, and 0 when both start together.
    ''' </summary>
    Public Function CompareUserPropInfo(x As UserPropertiesInfo, y As UserPropertiesInfo) As Integer


        If x.From = y.From Then
            Return 0
        Else
            If x.From < y.From Then
                Return -1
            Else
                Return 1
            End If
        End If
    End Function
    ''' <summary>
    ''' Loads one appointment by its Exchange ID and returns it as UserPropertiesInfo entries,
    ''' parsing Location and the time zone the same way as the older-items reader. A recurring
    ''' master expands into up to 50 occurrences, each tagged with the master's ID in MasterKey. No
    ''' extended properties are read, and no Switchfrom is computed.
    ''' </summary>
    Public Function Service_Appointments_Get_by_ItemID(ExchangeID As String) As List(Of UserPropertiesInfo)

        InitServiceMailbox()

        Dim AppointmentList As New List(Of UserPropertiesInfo)

        'Lade Master Appointments
        Dim oDelStdFolder As StandardFolderId = New StandardFolderId(StandardFolder.Calendar, myServiceMailbox)
        Try
            ' Only the Id is set, so no change key accompanies the fetch.
            Dim idConId As New ItemId With {.Id = ExchangeID}
            Dim app As Appointment = Service_Get_Item_Appointment(idConId)

            Dim oneApp As New UserPropertiesInfo
            ' A missing Location is not skipped here, so the split raises a
            ' NullReferenceException, which neither Catch below handles.
            Dim aVals() As String = app.Location.Split(CChar("|"))
            'SAMACCOUNTNAME|CATEGORYID|USERNOTE|SUBTITLE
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

            oneApp.SAMAccountName = app.Subject
            oneApp.From = app.StartTime
            oneApp.To = app.EndTime
            If app.IsAllDayEvent Then
                oneApp.To = app.EndTime.AddDays(-1)
            End If

            oneApp.ExchangeID = app.ItemId.Id
            oneApp.IsReadComplete = False
            ' The time zone follows the same priority as in the older-items reader, with the
            ' fourth Location field as the first fallback.
            If app.StartTimeZone IsNot Nothing AndAlso app.StartTimeZone.Id.ToLower <> "tzone://microsoft/utc" Then
                oneApp.UserTimezone = app.StartTimeZone.Id
            Else
                If app.StartTimeZone IsNot Nothing AndAlso app.StartTimeZone.Id.ToLower = "tzone://microsoft/utc" Then
                    Log.Error("Service_Appointments_Get_by_ItemID - Timezone is tzone://Microsoft/Utc, now set manually")
                Else
                    Log.Error("Service_Appointments_Get_by_ItemID - Timezone is Nothing, now set manually")
                End If
                If Not String.IsNullOrEmpty(sUserTimeZoneFromSubject) Then
                    Log.Debug("Service_Appointments_Get_by_ItemID - Timezone set manually from sUserTimeZoneFromSubject")
                    oneApp.UserTimezone = sUserTimeZoneFromSubject
                Else
                    Log.Debug("Service_Appointments_Get_by_ItemID - Timezone set manually to W. Europe Standard Time")
                    oneApp.UserTimezone = "W. Europe Standard Time"
                End If
            End If

            If app.InstanceType = InstanceType.Master Then

                Dim oeId As OccurrenceItemId
                ' The occurrence ID is built from the fetched master's ID and change key, and the
                ' loop varies only its Index.
                oeId = New OccurrenceItemId(app.ItemId.Id, app.ItemId.ChangeKey)

                Dim bAtLeastOneAppoinmentAdded As Boolean = False
                ' Same 1-to-50 expansion as the older-items reader, ending at the first occurrence
                ' that cannot be fetched.
                For lCntMaster As Integer = 1 To 50
                    Try
                        oeId.Index = lCntMaster
                        Dim currAppOcc As New UserPropertiesInfo
                        currAppOcc = DirectCast(oneApp.Clone, UserPropertiesInfo)

                        Dim appOccurrence As Appointment
                        appOccurrence = Service_Get_Item_Appointment(oeId)

                        currAppOcc.From = appOccurrence.StartTime
                        currAppOcc.To = appOccurrence.EndTime

                        If appOccurrence.IsAllDayEvent Then
                            currAppOcc.To = appOccurrence.EndTime.AddDays(-1)
                        End If

                        currAppOcc.ExchangeID = appOccurrence.ItemId.Id
                        ' MasterKey links each occurrence back to the master's ExchangeID so
                        ' callers can group the series.
                        currAppOcc.MasterKey = oneApp.ExchangeID
                        currAppOcc.ChangeKey = oeId.ChangeKey
                        If currAppOcc IsNot Nothing Then
                            bAtLeastOneAppoinmentAdded = True
                            AppointmentList.Add(currAppOcc)
                        End If
                    Catch ex As Exception
                        Exit For
                    End Try

                Next
                ' If no occurrence loads, the master entry itself is returned.
                If bAtLeastOneAppoinmentAdded = False Then
                    AppointmentList.Add(oneApp)
                End If

            Else
                If oneApp IsNot Nothing Then
                    AppointmentList.Add(oneApp)
                End If

            End If
            ' The list holds one entry for a single appointment, or one entry per loaded
            ' occurrence of a master.
            Return AppointmentList
        Catch e As ServiceRequestException
            Log.Error("SRE: " & e.Message)
            Throw New Exception(e.Message.ToString)
        Catch e As WebException
            Log.Error(e.Message & "")
            Throw New Exception(e.Message.ToString)
        End Try

    End Function


End Class
