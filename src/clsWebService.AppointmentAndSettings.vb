' Stores out-of-office appointments and global settings as items in a shared service mailbox,
' reached through the Exchange library after InitServiceMailbox has run. An appointment is built
' from a UserPropertiesInfo; its times are converted to the server's local zone and its settings
' are serialized to XML. That XML is split into ten string extended properties and also written
' into the text body, next to a tagged header. Settings live in the body of a Contact whose first
' email address identifies it. Create removes older copies before writing, Read parses the body
' back into gSettings.GlobalSettings, and another method reports when the contact was last
' modified.
Imports Independentsoft.Exchange
Imports Independentsoft.Exchange.Provisioning
Imports Independentsoft.Webdav
Imports System.IO.Compression
Imports System.DirectoryServices
Imports System.Security.Principal
Imports System.Web.Hosting
Imports System.Text.RegularExpressions


Partial Public Class clsWebService

    ''' <summary>
    ''' Returns the Id of the created calendar item, or an empty string when the XML is too long.
    ''' Service request and web errors are logged and rethrown as plain Exceptions carrying only the
    ''' message; other exceptions propagate unchanged.
    ''' </summary>
    Public Function Service_Appointment_Create(ByVal app As UserPropertiesInfo, Optional recurrence As Independentsoft.Exchange.Recurrence = Nothing) As String
        Try
            Log.Debug("ServiceAppointmentCreate: " & app.eMail)
            InitServiceMailbox()
            Dim serviceMailbox As New Mailbox(gSettings.GlobalSettings.EWSMail)
            Dim serviceFolderId As New StandardFolderId(StandardFolder.Calendar, serviceMailbox)
            Dim appointment As New Appointment With {.Subject = app.eMail}

            Dim tz As Independentsoft.Exchange.TimeZoneDefinition = Nothing
            Try
                ' An empty zone is replaced by the default Windows zone ID, and that value is
                ' written back into app, so later code and the serialized XML see it.
                If String.IsNullOrEmpty(app.UserTimezone) Then app.UserTimezone = "W. Europe Standard Time"
                Log.Debug("clsWebservice->Service_Appointment_Create GetTimezoneDefinition for: " & app.UserTimezone)
                tz = gSettings.cWS.GetTimeZoneDefinitionFromId(app.UserTimezone)
                If Not IsNothing(tz) Then
                    appointment.StartTimeZone = tz
                    appointment.EndTimeZone = tz

                    ' Keeps app.UserTimezone in line with the Id of the definition that was
                    ' actually applied to the appointment.
                    If app.UserTimezone <> appointment.StartTimeZone.Id Then
                        Log.Error("app.UserTimezone <> Timezone: " & app.UserTimezone & " <> " & tz.Id)
                        app.UserTimezone = appointment.StartTimeZone.Id
                    End If

                End If
            Catch ex As Exception
                ' Timezone failures are only logged, so the appointment is still created without
                ' zone definitions.
                Log.Error("Timezone ServiceAppointmentCreate: " & ex.ToString)
            End Try

            appointment.IsAllDayEvent = False
            appointment.StartTime = app.From
            appointment.EndTime = app.To


            'Convert from defined timezone to local timezone
            If Not tz Is Nothing Then
                Dim userStartTime As Date = appointment.StartTime
                Dim userEndTime As Date = appointment.EndTime
                Try
                    Dim tzInfo As System.TimeZoneInfo = System.TimeZoneInfo.FindSystemTimeZoneById(tz.Id)
                    ' Times are taken as wall-clock times in the user's zone. For example, 10:00
                    ' in W. Europe Standard Time in winter (UTC+1) becomes 09:00 on a server
                    ' running in UTC.
                    If System.TimeZoneInfo.Local.Id <> tzInfo.Id Then
                        'System timezone is not the appointment timezone. Convert start and end time to the local timezone.
                        Log.Debug($"clsWebService->ServiceAppointmentCreate: Local timezone (ID: {System.TimeZoneInfo.Local.Id}) <> appointment timezone (ID: {tzInfo.Id}) -> convert times")

                        ' The kind is cleared because ConvertTime with an explicit source zone
                        ' rejects a Local or Utc kind that disagrees with that zone.
                        Dim convertedStartTime As Date = Date.SpecifyKind(appointment.StartTime, DateTimeKind.Unspecified)
                        convertedStartTime = TimeZoneInfo.ConvertTime(convertedStartTime, tzInfo, TimeZoneInfo.Local)
                        Dim convertedEndTime As Date = Date.SpecifyKind(appointment.EndTime, DateTimeKind.Unspecified)
                        convertedEndTime = TimeZoneInfo.ConvertTime(convertedEndTime, tzInfo, TimeZoneInfo.Local)

                        Log.Debug($"clsWebService->ServiceAppointmentCreate: Times converted successfully. Timezone: {tzInfo.Id} -> {TimeZoneInfo.Local.Id} -- Starttime: {appointment.StartTime} -> {convertedStartTime} -- Endtime: {appointment.EndTime} -> {convertedEndTime}")

                        appointment.StartTime = convertedStartTime
                        appointment.EndTime = convertedEndTime
                    End If
                Catch ex As Exception
                    ' On any conversion error, such as a zone ID unknown to this machine, the
                    ' unconverted user times are restored.
                    Log.Debug("clsWebService->ServiceAppointmentCreate: ERROR converting times from appointment timezone to local timezone. " & ex.Message)
                    'Something went wrong. Use times of user: 
                    appointment.StartTime = userStartTime
                    appointment.EndTime = userEndTime
                End Try
            End If


            If app.OutOfOffice Then
                Log.Debug("ServiceAppointmentCreate: IsAllDayEvent")
                appointment.IsAllDayEvent = True
                ' All-day events end at the start of the following day, so one extra day keeps the
                ' last day inside the absence.
                appointment.EndTime = appointment.EndTime.AddDays(1)
            End If

            If Not IsNothing(recurrence) Then
                If Not app.OutOfOffice Then
                    ' TFrom and TTo are expected as "HH:MM". Each part goes through an implicit
                    ' string-to-number conversion in AddHours and AddMinutes.
                    Dim timeFrom As String() = app.TFrom.Split(":".ToCharArray)
                    Dim TimeTo As String() = app.TTo.Split(":".ToCharArray)
                    Dim computedStartTime As Date = appointment.StartTime
                    Dim computedEndTime As Date = appointment.EndTime
                    Try
                        ' Each time is rebuilt as date at midnight plus the daily time. For
                        ' example, TFrom "08:30" on the start date gives 08:30, and TTo "00:00" is
                        ' read as the end of the day, 23:59:59.
                        appointment.StartTime = DateSerial(appointment.StartTime.Year, appointment.StartTime.Month, appointment.StartTime.Day)
                        appointment.StartTime = appointment.StartTime.AddHours(timeFrom(0)).AddMinutes(timeFrom(1))
                        appointment.EndTime = DateSerial(appointment.EndTime.Year, appointment.EndTime.Month, appointment.EndTime.Day)
                        If TimeTo(0) = "00" AndAlso TimeTo(1) = "00" Then
                            appointment.EndTime = appointment.EndTime.AddHours(23).AddMinutes(59).AddSeconds(59)
                        Else
                            appointment.EndTime = appointment.EndTime.AddHours(TimeTo(0)).AddMinutes(TimeTo(1))
                        End If


                    Catch ex As Exception
                        ' If the times don't parse, for example a value without a colon, the
                        ' converted times computed above are kept.
                        appointment.StartTime = computedStartTime
                        appointment.EndTime = computedEndTime
                    End Try
                End If

                appointment.Recurrence = recurrence
                ' Recurring entries get their category raised into the range from 10 up, for
                ' example 3 becomes 13. Values already at 10 or more are left unchanged.
                If app.CategoryID < 10 Then app.CategoryID = app.CategoryID + 10
            End If

            Dim AttachmentStr As String = xmlService_AppointmentToXml(app)

            ' The limit matches ten properties of 250 characters each, the most the loop below can
            ' store.
            If AttachmentStr.Length > 2500 Then
                Log.Error("Appointment lenght > 2500! Notice field to long? Failed to create Appointment Exit.")
                Return String.Empty
            End If

            Dim settingsArray As New List(Of String)
            ' Splits the XML into 250-character chunks, shortening the last one. For example, a
            ' length of 600 gives chunks of 250, 250 and 100 at offsets 0, 250 and 500.
            For i As Integer = 0 To AttachmentStr.Length - 1 Step 250
                settingsArray.Add(AttachmentStr.Substring(i, IIf(i + 250 < AttachmentStr.Length, 250, AttachmentStr.Length - i)))
            Next

            ' Each date becomes "dd.MM.yyyy HH:mm" with zero padding; seconds are dropped.
            Dim sFrom As String = Format(app.Switchfrom.Day, "00") & "." & Format(app.Switchfrom.Month, "00") & "." & Format(app.Switchfrom.Year, "0000") & " " & Format(app.Switchfrom.Hour, "00") & ":" & Format(app.Switchfrom.Minute, "00")
            Dim wlbfrom As String = Format(app.WLBStart.Day, "00") & "." & Format(app.WLBStart.Month, "00") & "." & Format(app.WLBStart.Year, "0000") & " " & Format(app.WLBStart.Hour, "00") & ":" & Format(app.WLBStart.Minute, "00")
            Dim wlbto As String = Format(app.WLBDeliver.Day, "00") & "." & Format(app.WLBDeliver.Month, "00") & "." & Format(app.WLBDeliver.Year, "0000") & " " & Format(app.WLBDeliver.Hour, "00") & ":" & Format(app.WLBDeliver.Minute, "00")

            ' The fields are pipe-separated in a fixed order, so a reader must split them by
            ' position.
            Dim source As String = app.TFrom & "|" & app.TTo & "|" & sFrom & "|" _
                                   & CStr(app.WLBActive) & "|" & wlbfrom & "|" & wlbto & "|" & app.Template & "|" & app.NoteXtnd

            'Append flag so we know which version was used to create the oof mail 
            source = String.Format("{{oofX:{0}}}{1}{{oofXEnd}}", source.Length.ToString, source)

            ' Both the location and the comment are later copied into the body between their own
            ' tags.
            appointment.Location = CreateLocationLine(app)

            ' The comment starts with the marker "V6", followed by the out-of-office flag, the
            ' forwarding flags and the forward target, all pipe-separated.
            appointment.Comment = "V6" & "|" & app.OutOfOffice.ToString & "|" & app.ForwardInfoOnly.ToString & "|" & app.ToMeToo.ToString & "|" & app.Forward
            source += $"{{oofComment:}}{appointment.Comment}{{oofCommentEnd}}"
            source += $"{{oofLocation:}}{appointment.Location}{{oofLocationEnd}}"

            ' The body holds the tagged header line, then a newline, then the full XML.
            appointment.Body = New Body(source & System.Environment.NewLine & AttachmentStr, BodyType.Text)

            Dim pList As New List(Of PropertyName)
            Dim exList As New List(Of ExtendedProperty)
            ' All ten property names are always set. Those beyond the last chunk get an empty
            ' string, so readers always find galveno-oof-0 to galveno-oof-9.
            For z As Integer = 0 To 9
                pList.Add(New PropertyName("galveno-oof-" & z.ToString, StandardPropertySet.PublicStrings, MapiPropertyType.String))
                If z <= (settingsArray.Count - 1) Then
                    exList.Add(New ExtendedProperty(pList(z), settingsArray(z)))
                Else
                    exList.Add(New ExtendedProperty(pList(z), ""))
                End If
                appointment.ExtendedProperties.Add(exList(z))
            Next

            ' These fixed flags mark the entry as a private out-of-office block with no reminder.
            appointment.ResponseStatus = ResponseStatus.Unknown
            appointment.IsPrivate = True
            appointment.ReminderIsSet = False
            appointment.MeetingStatus = MeetingStatus.IsOutOfDate
            appointment.BusyStatus = BusyStatus.OutOfOffice
            Try
                ' Adds at most one category: the first default-subject entry whose recognition
                ' matches the startup language (ignoring case), whose subject equals app.Notes and
                ' whose category isn't empty. Errors here are only logged.
                For i As Integer = 0 To gSettings.GlobalSettings.DEFSubject_All_Languages.Count - 1
                    If gSettings.GlobalSettings.DEFSubject_All_Languages(i).Recognition.ToLower = mySettingsOof.INI_StartUpLanguage.ToLower AndAlso gSettings.GlobalSettings.DEFSubject_All_Languages(i).Subject = app.Notes AndAlso Not String.IsNullOrEmpty(gSettings.GlobalSettings.DEFSubject_All_Languages(i).Category) Then
                        appointment.Categories.Add(gSettings.GlobalSettings.DEFSubject_All_Languages(i).Category)
                        Log.Debug("ServiceAppointmentCreate: Category added: " & gSettings.GlobalSettings.DEFSubject_All_Languages(i).Category)
                        Exit For
                    End If

                Next

            Catch ex As Exception
                Log.Debug("ServiceAppointmentCreate: Category EX: " & ex.Message)
            End Try

            Return myServiceService.CreateItem(appointment, serviceFolderId).Id

        Catch r As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE ServiceAppointmentCreate: " & r.Message.ToString)
            Throw New Exception(r.Message.ToString)
        Catch w As System.Net.WebException
            Log.Error("WE ServiceAppointmentCreate: " & w.Message.ToString)
            Throw New Exception(w.Message.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Searches the cached server timezone list linearly for an exact, case-sensitive Id match. It
    ''' returns Nothing when there is no match or when the search throws.
    ''' </summary>
    Public Function GetTimeZoneDefinitionFromId(ByVal timeZoneDefinitionId As String) As Independentsoft.Exchange.TimeZoneDefinition
        Try
            Dim tz As Independentsoft.Exchange.TimeZoneDefinition = Nothing

            For Each t As Independentsoft.Exchange.TimeZoneDefinition In gSettings.myServiceServerTimezones
                If t.Id = timeZoneDefinitionId Then
                    Log.Debug("clsWebService->GetTimeZoneDefinitionFromId Timezone: " & t.Id)
                    tz = t
                    Exit For
                End If
            Next

            Return tz
        Catch ex As Exception
            Log.Error("in clsWebService->GetTimeZoneDefinitionFromId: " & ex.Message)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Removes every span from "&lt;" to the next "&gt;", so "&lt;b&gt;Hi&lt;/b&gt;" gives "Hi". A
    ''' "&lt;" without a closing "&gt;" stays in the text.
    ''' </summary>
    Public Function RemoveHTMLTags(HTMLCode As String) As String
        Try
            Return Regex.Replace(HTMLCode, "<[^>]*>", "")
        Catch ex As Exception
            ' Any error, such as a null input, is rethrown as a plain Exception with only the
            ' original message.
            Throw New Exception(ex.Message.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Deleting any occurrence of a recurring series deletes the whole series through its master
    ''' item. Any other item is deleted by its own Id.
    ''' </summary>
    Public Sub Service_Appointment_Delete(ByVal ItemId As String)
        Try
            Log.Debug("Service_Appointment_Delete: " & ItemId)
            InitServiceMailbox()
            Dim T_ItemId As New ItemId With {.Id = ItemId}
            Dim appo As Appointment = Service_Get_Item_Appointment(T_ItemId)
            If appo.InstanceType = Independentsoft.Exchange.InstanceType.Occurrence Then
                ' The master is fetched first so that it is deleted by its own ItemId.
                Dim MasterID As New Independentsoft.Exchange.RecurringMasterItemId(appo.ItemId.Id, appo.ItemId.ChangeKey)
                Dim rApp As Appointment = Service_Get_Item_Appointment(MasterID)
                myServiceService.DeleteItem(rApp.ItemId)
            Else
                myServiceService.DeleteItem(T_ItemId)
            End If

        Catch r As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & r.Message)
            Throw New Exception(r.Message.ToString)
        Catch ex As Exception
            Throw New Exception(ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Hard-deletes every Contact whose first email address equals userMail, paging through the
    ''' results 100 at a time.
    ''' </summary>
    Private Sub Service_Settings_Delete(ByVal userMail As String)
        Try

            InitServiceMailbox()
            Dim serviceMailbox As New Mailbox(gSettings.GlobalSettings.EWSMail)
            Dim sFolderID As New StandardFolderId(StandardFolder.Contacts, serviceMailbox)

            Dim fp As New IsEqualTo(ContactPropertyPath.Email1Address, userMail)
            Dim indexPointer As Integer = 0
            Dim response As FindItemResponse
            Do
                Dim deletedCount As Integer = 0
                Dim view As New IndexedPageView(indexPointer, IndexBasePoint.Beginning, 100)
                response = myServiceService.FindItem(sFolderID, AppointmentPropertyPath.AllPropertyPaths, fp, view)
                For i As Integer = 0 To response.Items.Count - 1
                    If TypeOf (response.Items(i)) Is Contact Then
                        myServiceService.DeleteItem(response.Items(i).ItemId, DeleteType.HardDelete)
                        deletedCount += 1
                    End If
                Next
                ' The loop ends once the offset of the next page reaches the total reported for
                ' the search.
                If response.IndexedPagingOffset >= response.TotalItemsInView Then
                    Exit Do
                End If
                ' Deleted items shift later items forward, so the next start is moved back by the
                ' number deleted. For example, with 250 matches the first page deletes 100 and
                ' returns offset 100, so the next page starts again at 0, where the remaining 150
                ' now begin.
                indexPointer = response.IndexedPagingOffset - deletedCount
                ' Reports progress as the offset reached and the total in view.
                RaiseEvent BgwInfo(response.IndexedPagingOffset, response.TotalItemsInView)
            Loop

        Catch r As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & r.Message)
            Throw New Exception(r.Message.ToString)
        Catch ex As Exception
            Throw New Exception(ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the LastModifiedTime of the first Contact found for the fixed service address, cut
    ''' to whole seconds and turned into text with the current culture's date and time format.
    ''' </summary>
    Public Function Service_Settings_Get_DateLastmodified() As String

        InitServiceMailbox()
        Dim serviceMailbox As New Mailbox(gSettings.GlobalSettings.EWSMail)
        Dim sFolderID As New StandardFolderId(StandardFolder.Contacts, serviceMailbox)
        Dim sServicerMail As String = "_ci-oof-service@defaultdomain.com"
        Try
            Dim fp As New IsEqualTo(ContactPropertyPath.Email1Address, sServicerMail)

            Dim response As FindItemResponse = myServiceService.FindItem(StandardFolder.Contacts, ContactPropertyPath.AllPropertyPaths, fp)

            For i As Integer = 0 To response.Items.Count - 1
                Dim _response As Independentsoft.Exchange.Item
                If TypeOf (response.Items(i)) Is Independentsoft.Exchange.Contact Then
                    _response = CType(response.Items(i), Independentsoft.Exchange.Contact)

                    Dim dt As Date = _response.LastModifiedTime
                    Return CStr(DateSerial(dt.Year, dt.Month, dt.Day)) & " " & CStr(TimeSerial(dt.Hour, dt.Minute, dt.Second))
                End If
            Next

            ' With no matching items, and also on service or web errors below, the current time is
            ' returned instead.
            If response.Items.Count = 0 Then
                'DateLastModified not found
                Return CStr(DateSerial(Now.Year, Now.Month, Now.Day)) & " " & CStr(TimeSerial(Now.Hour, Now.Minute, Now.Second))
            End If
        Catch r As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & r.Message)
            Return CStr(DateSerial(Now.Year, Now.Month, Now.Day)) & " " & CStr(TimeSerial(Now.Hour, Now.Minute, Now.Second))
        Catch w As System.Net.WebException
            Log.Error(w.Message & "")
            Return CStr(DateSerial(Now.Year, Now.Month, Now.Day)) & " " & CStr(TimeSerial(Now.Hour, Now.Minute, Now.Second))
        End Try

    End Function

    ''' <summary>
    ''' Loads the global settings from the plain-text body of the first matching Contact. It returns
    ''' False when nothing is found or when a service or web error occurs.
    ''' </summary>
    Public Function Service_Settings_Read() As Boolean
        InitServiceMailbox()

        ' The CustomerID is saved before parsing so that it can be restored if the stored XML
        ' leaves it empty.
        Dim CustomerID_old As String = gSettings.GlobalSettings.CustomerID
        Dim serviceMailbox As New Mailbox(gSettings.GlobalSettings.EWSMail)
        Dim sFolderID As New StandardFolderId(StandardFolder.Contacts, serviceMailbox)
        Dim sServicerMail As String = "_ci-oof-service@defaultdomain.com"
        Try
            Dim fp As New IsEqualTo(ContactPropertyPath.Email1Address, sServicerMail)

            Dim response As FindItemResponse = myServiceService.FindItem(StandardFolder.Contacts, ContactPropertyPath.AllPropertyPaths, fp)

            For i As Integer = 0 To response.Items.Count - 1
                If TypeOf (response.Items(i)) Is Contact Then
                    Dim _con As Contact
                    ' The contact is fetched again by ItemId, and only its plain-text body is
                    ' passed to the parser.
                    _con = myServiceService.GetContact(response.Items(i).ItemId)
                    Log.Debug("Email1Address = " & _con.Email1Address)
                    Log.Debug("----------------------------------------------------------------")
                    xmlService_XmlToMainSettings(_con.BodyPlainText, gSettings.GlobalSettings)
                    Exit For
                End If
            Next
            ' The count is checked after the loop, so when the list is empty nothing has been
            ' parsed.
            If response.Items.Count = 0 Then
                Log.Debug($"Service_Settings_Read: Response.Items.Count = 0 -> Service contact not found.")
                Return False
            End If

            If String.IsNullOrEmpty(gSettings.GlobalSettings.CustomerID) Then
                gSettings.GlobalSettings.CustomerID = CustomerID_old
            End If

            Return True

        Catch r As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & r.Message)
            Return False
        Catch w As System.Net.WebException
            Log.Error(w.Message & "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Replaces the settings contact: any contacts with the same first email address are deleted
    ''' first, then one new contact is created whose text body holds the serialized global settings.
    ''' </summary>
    Public Function Service_Settings_Create(ByVal sServicemail As String) As Boolean
        Try
            InitServiceMailbox()
            Dim serviceMailbox As New Mailbox(gSettings.GlobalSettings.EWSMail)
            Dim serviceFolderId As New StandardFolderId(StandardFolder.Contacts, serviceMailbox)
            ' Deleting first stops repeated saves from piling up copies that a later read would
            ' choose from.
            Service_Settings_Delete(sServicemail)
            Dim MainSettingsXML As String = xmlService_MainSettingsToXml(gSettings.GlobalSettings)
            Dim Con As New Contact With {.Email1Address = sServicemail}
            Con.Subject = sServicemail

            Con.Surname = sServicemail
            ' The contact is filed by surname, which holds the service address, so the entry is
            ' easy to find in the folder.
            Con.FileAsMapping = FileAsMapping.LastCommaFirst
            Con.Email1Type = "SMTP"
            Con.Body = New Body(MainSettingsXML) With {.Type = BodyType.Text}
            myServiceService.CreateItem(Con, serviceFolderId)
            Return True

        Catch r As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE: " & r.Message)
            ' Failures are logged and rethrown as plain Exceptions, so the method returns True
            ' whenever it returns at all.
            Throw New Exception(r.Message.ToString)
        Catch w As System.Net.WebException
            Log.Error(w.Message & "")
            Throw New Exception(w.Message.ToString)
        End Try
    End Function

End Class
