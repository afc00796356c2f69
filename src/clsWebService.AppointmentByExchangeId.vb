' Reads a calendar item from the service mailbox by its ID and rebuilds the application's settings
' from XML stored across ten extended properties. When no XML is stored, or it fails to parse, it
' falls back to Handle_Appointment_Version1. The read also repairs data: it fills a missing zone
' or missing dates, maps old display-name zones to IDs and renames .txt templates. When anything
' changed, it writes the zone, body, XML parts and location line back, then re-reads the item. The
' result is then aligned to the concrete instance through the recurring master; a second function
' finds one occurrence by master key, ID and change key.
Imports System.ComponentModel
Imports System.Net
Imports System.Security.Claims
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports Independentsoft.Exchange
Imports Independentsoft
Imports Independentsoft.Exchange.RetentionType
Imports Newtonsoft.Json
Imports SautinSoft
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic.FileIO

Imports System.Data.SqlClient

Partial Public Class clsWebService

    ''' <summary>
    ''' Returns the decoded settings with IsReadComplete set; any failure outside the inner handlers
    ''' is rethrown as a plain Exception carrying only the message.
    ''' </summary>
    Public Function Service_Appointment_GetByExchangeID(ExchangeID As String) As UserPropertiesInfo
        'Loads an Appointment with the ExchangeID
        'Never comes a Timezone with it... look at code

        InitServiceMailbox()
        ' Set only when stored XML exists but throws while decoding; that sends the item through
        ' the version 1 path below.
        Dim hasVersion1 As Boolean = False

        ' Must be filled by decoding or by the version 1 path, because every later step reads its
        ' members directly.
        Dim Userpropertiesinfo As UserPropertiesInfo = Nothing

        Try
            Dim myServiceBase As Item = Nothing
            Dim myServiceAppointment As Appointment = Nothing
            Dim myServiceAppointmentString As String = String.Empty

            ' Лог: 1
            Log.Debug("Service_Appointment_GetByExchangeID: 1")
            Dim myGetItemId As New ItemId With {.Id = ExchangeID}
            ' GetItem returns a general Item; only an Appointment is processed further, otherwise
            ' myServiceAppointment stays Nothing.
            myServiceBase = myServiceService.GetItem(myGetItemId, propertyPaths)

            If myServiceBase IsNot Nothing AndAlso TypeOf myServiceBase Is Appointment Then
                myServiceAppointment = myServiceBase

                ' Сбор XML-частей
                If myServiceAppointment.ExtendedProperties IsNot Nothing Then
                    ' The XML is split over ten properties named myPropertyNames(0) to (9) and
                    ' joined in that order; a missing or failing part is skipped so the remaining
                    ' parts still join.
                    For iXMLPart = 0 To 9
                        Try
                            If myServiceAppointment.ExtendedProperties(myPropertyNames.Item(iXMLPart)) IsNot Nothing Then
                                myServiceAppointmentString &= myServiceAppointment.ExtendedProperties(myPropertyNames.Item(iXMLPart)).Value
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End If

                ' Декодирование XML
                Try
                    If Not String.IsNullOrEmpty(myServiceAppointmentString) Then
                        ' An empty joined string skips decoding entirely, so hasVersion1 can only
                        ' be set when parts were found.
                        Userpropertiesinfo = modXMLHelperOoF.xmlService_XmlToAppointment(myServiceAppointmentString)
                    End If
                Catch exX As Exception
                    ' A parse failure is logged, also queued in gSettings.ErrorMessages, and the
                    ' item is later reloaded through Handle_Appointment_Version1.
                    hasVersion1 = True
                    Dim sError As String = "EX: " & exX.ToString & " - ID: " & ExchangeID
                    Log.Error(sError)
                    gSettings.ErrorMessages.Add(sError & " - Warum ist der Termin Version 1.0?")
                End Try

                ' This only changes the in-memory item: the zone named in the stored settings is
                ' attached when the item has none; nothing is sent to the server here.
                If myServiceAppointment.StartTimeZone Is Nothing AndAlso Userpropertiesinfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(Userpropertiesinfo.UserTimezone) Then
                    Dim stz As TimeZoneDefinition = Nothing

                    Log.Debug("clsWebservice->Service_Appointment_GetByExchangeID GetTimezoneDefinition for: " & Userpropertiesinfo.UserTimezone)

                    stz = gSettings.cWS.GetTimeZoneDefinitionFromId(Userpropertiesinfo.UserTimezone)
                    myServiceAppointment.StartTimeZone = stz

                End If

            End If

            ' Wrapped because myServiceAppointment is Nothing when the item is not an appointment;
            ' the shorter message is logged instead.
            Try
                Log.Debug("Service_Appointment_GetByExchangeID: 2 " & myServiceAppointment.StartTime & " " & myServiceBase.Subject)
            Catch ex As Exception
                Log.Debug("Service_Appointment_GetByExchangeID: 2")
            End Try

            Dim AppointmentNeedUpdate As Boolean = False

            ' No stored parts means settings in the older format; they are loaded by
            ' Handle_Appointment_Version1 and marked for writing back in the split-XML form.
            If String.IsNullOrEmpty(myServiceAppointmentString) Then
                ' Fall 2: nicht neue Version – geladen über Version 1
                Userpropertiesinfo = Handle_Appointment_Version1(ExchangeID)
                AppointmentNeedUpdate = True
            End If

            If hasVersion1 Then
                Userpropertiesinfo = Handle_Appointment_Version1(ExchangeID)
                AppointmentNeedUpdate = True
            End If

            ' An empty zone becomes the default "W. Europe Standard Time", which later resolves to
            ' the TimeZoneDefinition written to the item.
            If String.IsNullOrEmpty(Userpropertiesinfo.UserTimezone) Then
                Userpropertiesinfo.UserTimezone = "W. Europe Standard Time"
                AppointmentNeedUpdate = True
            Else
                ' A value opening with "(" is an older display name; it is compared exactly with
                ' each system zone's DisplayName and replaced by that zone's Id.
                If Userpropertiesinfo.UserTimezone.StartsWith("(") Then ' Mig-Old
                    ' Altes Format..
                    Dim bUpdate As Boolean = False
                    For Each tz In TimeZoneInfo.GetSystemTimeZones

                        Log.Debug(tz.DisplayName)

                        If tz.DisplayName = Userpropertiesinfo.UserTimezone Then
                            Userpropertiesinfo.UserTimezone = tz.Id
                            AppointmentNeedUpdate = True
                            bUpdate = True
                            Exit For

                        End If
                    Next

                    ' With no matching display name the default zone is used, but this alone does
                    ' not mark the item for update.
                    If bUpdate = False Then
                        Userpropertiesinfo.UserTimezone = "W. Europe Standard Time"
                    End If
                    Log.Debug("Service_Appointment_GetByExchangeID: LOCAL Displayname..." & TimeZoneInfo.Local.DisplayName)

                Else
                    ' A stored zone that differs from the item's start zone, or an item without
                    ' one, causes the item to be rewritten with the stored zone.
                    If myServiceAppointment.StartTimeZone Is Nothing OrElse Userpropertiesinfo.UserTimezone <> myServiceAppointment.StartTimeZone.Id Then
                        AppointmentNeedUpdate = True
                    End If
                End If
            End If

            ' Dates before the DateSerial cutoff, including an unset Date, are treated as missing
            ' and taken from the item's start and end.
            If Userpropertiesinfo.From < DateSerial(1980, 1, 2) Then
                Userpropertiesinfo.From = myServiceAppointment.StartTime
                AppointmentNeedUpdate = True
            End If

            If Userpropertiesinfo.To < DateSerial(1980, 1, 2) Then
                Userpropertiesinfo.To = myServiceAppointment.EndTime
                AppointmentNeedUpdate = True
            End If

            ' The check ignores case, so "Mail.TXT" becomes "Mail.htm": the last four characters
            ' are cut and ".htm" is appended.
            If Userpropertiesinfo.Template.ToLower.EndsWith(".txt") Then
                '.. kann nach der Migration raus
                Userpropertiesinfo.Template = Userpropertiesinfo.Template.Substring(0, Userpropertiesinfo.Template.Length - 4) & ".htm"
                AppointmentNeedUpdate = True
            End If

            ' The write-back runs in a fixed order: start zone, end zone, plain-text body, ten XML
            ' parts, then the location line, followed by a re-read.
            If AppointmentNeedUpdate Then
                Try
                    Dim czone As TimeZoneDefinition = Nothing

                    Log.Debug("clsWebservice->Service_Appointment_GetByExchangeID GetTimezoneDefinition for: " & Userpropertiesinfo.UserTimezone)

                    czone = gSettings.cWS.GetTimeZoneDefinitionFromId(Userpropertiesinfo.UserTimezone)
                    ' An ID with no definition is replaced by the default zone, and the lookup is
                    ' retried once.
                    If czone Is Nothing Then
                        Userpropertiesinfo.UserTimezone = "W. Europe Standard Time"
                        Log.Debug("Service_Appointment_GetByExchangeID Set Timezone Manually: AppointmentNeedUpdate Timezone: " & Userpropertiesinfo.UserTimezone)
                        czone = gSettings.cWS.GetTimeZoneDefinitionFromId(Userpropertiesinfo.UserTimezone)
                    End If

                    ' If even the default has no definition, nothing is written and the values
                    ' computed above are returned unchanged.
                    If Not czone Is Nothing Then

                        Dim myItemID = myServiceAppointment.ItemId
                        Dim myXML As String = modXMLHelperOoF.xmlService_AppointmentToXml(Userpropertiesinfo)
                        Dim myBodyString As [Property]

                        myBodyString = New [Property](ItemPropertyPath.BodyPlainText, myXML)
                        Dim mylittleXML As New List(Of String)
                        ' Splits the XML into 250-character chunks, with the last one shorter; for
                        ' example, 600 characters give chunks of 250, 250 and 100.
                        For iX As Integer = 0 To myXML.Length - 1 Step 250
                            mylittleXML.Add(myXML.Substring(iX, IIf(iX + 250 < myXML.Length, 250, myXML.Length - iX)))
                        Next

                        ' Both branches write the same sequence; for a series master, the master
                        ' is also fetched first and that result is discarded.
                        If myServiceAppointment.InstanceType = InstanceType.Master Then

                            Dim recMaster As New RecurringMasterItemId(myServiceAppointment.ItemId.Id, myServiceAppointment.ItemId.ChangeKey)
                            Service_Get_Item_Appointment(recMaster)

                            Dim myTimezoneStart = New [Property](AppointmentPropertyPath.StartTimeZone, czone)
                            ' Each UpdateItem returns an ItemId that is passed to the next call,
                            ' so each write uses the ID returned by the one before.
                            myItemID = myServiceService.UpdateItem(myItemID, myTimezoneStart)

                            Try
                                Dim myTimezoneEnd = New [Property](AppointmentPropertyPath.EndTimeZone, czone)
                                ' A failing end-zone update is only logged, so the body and XML
                                ' parts are still written.
                                myItemID = myServiceService.UpdateItem(myItemID, myTimezoneEnd)
                            Catch ex As Exception
                                Log.Debug("EX End-Timezone Service_Appointment_GetByExchangeID: " & ex.ToString)
                            End Try

                            myItemID = myServiceService.UpdateItem(myItemID, myBodyString)

                            Dim plist As List(Of ExtendedProperty)
                            plist = New List(Of ExtendedProperty)
                            ' All ten slots are written. Slots past the last chunk get empty
                            ' strings, which clears parts left over from a longer earlier XML, and
                            ' chunks past the tenth (beyond 2500 characters) are never stored.
                            For ix = 0 To 9
                                If ix <= mylittleXML.Count - 1 Then
                                    plist.Add(New ExtendedProperty(myPropertyNames.Item(ix), mylittleXML.Item(ix)))
                                Else
                                    plist.Add(New ExtendedProperty(myPropertyNames.Item(ix), ""))
                                End If
                                myItemID = myServiceService.UpdateItem(myItemID, plist(ix))
                            Next

                            ' CreateLocationLine builds the "|"-separated location text that
                            ' Service_Appointments_Get_by_ItemID_With_ChangeKey splits to read
                            ' category, notes and zone.
                            Dim myLocationexProp As [Property] = New [Property](AppointmentPropertyPath.Location, CreateLocationLine(Userpropertiesinfo))
                            myItemID = myServiceService.UpdateItem(myItemID, myLocationexProp)

                            ' Waits 300 ms before the item is read back below.
                            Thread.Sleep(300)
                        Else
                            Dim myTimezoneStart = New [Property](AppointmentPropertyPath.StartTimeZone, czone)
                            myItemID = myServiceService.UpdateItem(myItemID, myTimezoneStart)

                            Try
                                Dim myTimezoneEnd = New [Property](AppointmentPropertyPath.EndTimeZone, czone)
                                myItemID = myServiceService.UpdateItem(myItemID, myTimezoneEnd)
                            Catch ex As Exception
                                Log.Debug("EX End-Timezone Service_Appointment_GetByExchangeID: " & ex.ToString)
                            End Try

                            myItemID = myServiceService.UpdateItem(myItemID, myBodyString)

                            Dim plist As List(Of ExtendedProperty)
                            plist = New List(Of ExtendedProperty)
                            For ix = 0 To 9
                                If ix <= mylittleXML.Count - 1 Then
                                    plist.Add(New ExtendedProperty(myPropertyNames.Item(ix), mylittleXML.Item(ix)))
                                Else
                                    plist.Add(New ExtendedProperty(myPropertyNames.Item(ix), ""))
                                End If
                                myItemID = myServiceService.UpdateItem(myItemID, plist(ix))
                            Next

                            Dim myLocationexProp As [Property] = New [Property](AppointmentPropertyPath.Location, CreateLocationLine(Userpropertiesinfo))
                            myItemID = myServiceService.UpdateItem(myItemID, myLocationexProp)

                            Thread.Sleep(300)

                        End If

                        ' Re-reads the updated item and decodes the stored parts again, so the
                        ' result reflects what the server now holds.
                        myServiceAppointment = Service_Get_Item_Appointment(myItemID)

                        myServiceAppointmentString = String.Empty

                        For iXMLPart = 0 To 9
                            Try
                                myServiceAppointmentString = myServiceAppointmentString & myServiceAppointment.ExtendedProperties(myPropertyNames.Item(iXMLPart)).Value
                            Catch exc As Exception

                            End Try
                        Next

                        If Not String.IsNullOrEmpty(myServiceAppointmentString) Then
                            Userpropertiesinfo = modXMLHelperOoF.xmlService_XmlToAppointment(myServiceAppointmentString)
                        End If
                    End If
                Catch ex As Exception
                    ' A failure during write-back is only logged; the values computed before the
                    ' update are still returned.
                    Log.Error("EX Timezone Service_Appointment_GetByExchangeID: " & ex.ToString)
                End Try
            End If

            If myServiceAppointment.InstanceType = InstanceType.Occurrence Then
                Dim occurrence As New OccurrenceItemId(myServiceAppointment.ItemId.Id, myServiceAppointment.ItemId.ChangeKey)
                ' Runs a single time with index 1; an exception only ends the loop, leaving
                ' ChangeKey as it was.
                For i = 1 To 1
                    Try
                        occurrence.Index = i
                        Userpropertiesinfo.ChangeKey = occurrence.ChangeKey
                    Catch ex_break As Exception
                        Exit For
                    End Try
                Next
                ' The stored data are the series' (its first occurrence): an occurrence's dates and
                ' switch time are moved by its distance from the series start, and its master is
                ' kept, as Service_Appointments_Get_by_ItemID_With_ChangeKey reads it.
                Dim master As Appointment = Service_Get_Item_Appointment(New RecurringMasterItemId(myServiceAppointment.ItemId.Id, myServiceAppointment.ItemId.ChangeKey))
                Userpropertiesinfo.MasterKey = master.ItemId.Id
                Dim shift As TimeSpan = myServiceAppointment.StartTime - master.StartTime
                Userpropertiesinfo.From = Userpropertiesinfo.From.Add(shift)
                Userpropertiesinfo.To = Userpropertiesinfo.To.Add(shift)
                Userpropertiesinfo.Switchfrom = Userpropertiesinfo.Switchfrom.Add(shift)
            ElseIf myServiceAppointment.InstanceType = InstanceType.Master Then

                Dim TheTimeDiffBetweenMasterAndSwitchfrom As Long
                ' Switchfrom is rebuilt from date, hour and minute only, dropping seconds so the
                ' minute difference below is exact.
                Dim dSwitch As DateTime = DateSerial(Userpropertiesinfo.Switchfrom.Year, Userpropertiesinfo.Switchfrom.Month, Userpropertiesinfo.Switchfrom.Day).AddHours(Userpropertiesinfo.Switchfrom.Hour).AddMinutes(Userpropertiesinfo.Switchfrom.Minute)
                Dim dFrom As DateTime = Userpropertiesinfo.From
                If Not String.IsNullOrEmpty(Userpropertiesinfo.TFrom) Then
                    Dim myTime = Split(Userpropertiesinfo.TFrom, ":")
                    Dim MyHours As Integer = CInt(myTime(0))
                    Dim MyMinutes As Integer = CInt(myTime(1))
                    ' TFrom is read as "hours:minutes" and placed on From's date; when it is
                    ' empty, midnight is used.
                    dFrom = New Date(Userpropertiesinfo.From.Ticks).Date.AddHours(MyHours).AddMinutes(MyMinutes)
                Else
                    dFrom = New Date(Userpropertiesinfo.From.Ticks).Date.AddHours(0).AddMinutes(0)
                End If
                ' Example: with dFrom at 08:00 and Switchfrom at 10:30 on the same day, the
                ' difference is 150 minutes.
                TheTimeDiffBetweenMasterAndSwitchfrom = DateDiff(DateInterval.Minute, dFrom, dSwitch)
                Log.Debug("Service_Appointment_GetByExchangeID: MasterTimeDiff: " & TheTimeDiffBetweenMasterAndSwitchfrom)

                Userpropertiesinfo.ChangeKey = myServiceAppointment.ItemId.ChangeKey

                Dim myRecmaster = New RecurringMasterItemId(myServiceAppointment.ItemId.Id, myServiceAppointment.ItemId.ChangeKey)
                Dim ap = Service_Get_Item_Appointment(myRecmaster)

                Userpropertiesinfo.MasterKey = ap.ItemId.Id


                Dim difftime As Long = 0
                ' Minutes from the master's start to the stored From, applied as an offset to this
                ' item's own start and end.
                difftime = DateDiff(DateInterval.Minute, ap.StartTime, Userpropertiesinfo.From)
                Userpropertiesinfo.From = myServiceAppointment.StartTime.AddMinutes(difftime)
                Userpropertiesinfo.To = myServiceAppointment.EndTime.AddMinutes(difftime)
                ' For an all-day item, one day is taken off the end so To names the last covered
                ' day rather than the day after.
                If myServiceAppointment.IsAllDayEvent Then
                    Userpropertiesinfo.To = myServiceAppointment.EndTime.AddDays(-1).AddMinutes(difftime)
                End If

                If Not String.IsNullOrEmpty(Userpropertiesinfo.TFrom) Then
                    Dim myTime = Split(Userpropertiesinfo.TFrom, ":")
                    Dim MyHours As Integer = CInt(myTime(0))
                    Dim MyMinutes As Integer = CInt(myTime(1))
                    ' Rebuilds the switch time on the new From date as midnight plus the saved
                    ' difference plus TFrom; with 150 minutes and TFrom "08:00", that gives 10:30.
                    Userpropertiesinfo.Switchfrom = New Date(Userpropertiesinfo.From.Ticks).Date.AddMinutes(TheTimeDiffBetweenMasterAndSwitchfrom).AddHours(MyHours).AddMinutes(MyMinutes)
                Else
                    Userpropertiesinfo.Switchfrom = New Date(Userpropertiesinfo.From.Ticks).Date.AddMinutes(TheTimeDiffBetweenMasterAndSwitchfrom).AddHours(0).AddMinutes(0)
                End If

            ElseIf myServiceAppointment.InstanceType = InstanceType.Exception Then

                ' An exception instance gets only its change key and master ID; its dates stay as
                ' decoded.
                Log.Error("Service_Appointment_GetByExchangeID: got InstanceType.Exception")
                Userpropertiesinfo.ChangeKey = myServiceAppointment.ItemId.ChangeKey
                Dim myRecmaster = New RecurringMasterItemId(myServiceAppointment.ItemId.Id, myServiceAppointment.ItemId.ChangeKey)
                Dim ap = Service_Get_Item_Appointment(myRecmaster)
                Userpropertiesinfo.MasterKey = ap.ItemId.Id

            End If
            Userpropertiesinfo.ExchangeID = myServiceAppointment.ItemId.Id

        Catch ex As Exception
            ' A new Exception is thrown with only the message, so the original exception type and
            ' stack trace do not reach the caller.
            Throw New Exception(ex.Message.ToString)
        End Try

        Userpropertiesinfo.IsReadComplete = True
        Return Userpropertiesinfo

    End Function

    ''' <summary>
    ''' Finds the occurrence of a series whose ID and change key match those in item, and builds its
    ''' settings from the series master; returns Nothing when MasterKey is empty, the master is not
    ''' a series, or no occurrence matches.
    ''' </summary>
    Public Function Service_Appointments_Get_by_ItemID_With_ChangeKey(item As UserPropertiesInfo) As UserPropertiesInfo
        InitServiceMailbox()

        'Gibt einen Appointment anhand der AppointmentID aus

        Dim myFolderID As New StandardFolderId(StandardFolder.Calendar, myServiceMailbox)
        Dim myAP As Appointment = Nothing

        Dim myitem As UserPropertiesInfo

        Try
            If String.IsNullOrEmpty(item.MasterKey) Then
                Return Nothing
            End If

            Dim myRecmaster = New ItemId With {.Id = item.MasterKey}
            ' MasterKey is the master ID saved by Service_Appointment_GetByExchangeID for
            ' occurrences.
            myAP = Service_Get_Item_Appointment(myRecmaster)

            myitem = New UserPropertiesInfo
            ' The location line is read by position: part 1 is the category number, part 2 the
            ' notes, and part 3 a time zone ID. A part that is missing or will not convert leaves
            ' that field at its default.
            Dim myAppLines As String() = myAP.Location.Split(New Char() {"|"c})

            Try
                myitem.CategoryID = CInt(myAppLines(1))
            Catch ex As Exception

            End Try

            Try
                myitem.Notes = myAppLines(2)
            Catch ex As Exception

            End Try
            Dim sUserTimeZoneFromSubject As String = String.Empty

            Try
                sUserTimeZoneFromSubject = CStr(myAppLines(3))
            Catch ex As Exception

            End Try


            ' The user account name is kept in the item's subject.
            myitem.SAMAccountName = myAP.Subject
            myitem.From = myAP.StartTime
            myitem.To = myAP.EndTime
            If myAP.IsAllDayEvent Then
                myitem.To = myAP.EndTime.AddDays(-1)
            End If

            myitem.ExchangeID = myAP.ItemId.Id
            myitem.IsReadComplete = False

            ' The item's own zone is used unless it is absent or the UTC zone; in those cases part
            ' 3 of the location line is used, or else "W. Europe Standard Time".
            If Not myAP.StartTimeZone Is Nothing AndAlso myAP.StartTimeZone.Id.ToLower <> "tzone://microsoft/utc" Then
                myitem.UserTimezone = myAP.StartTimeZone.Id
            Else
                If Not myAP.StartTimeZone Is Nothing AndAlso myAP.StartTimeZone.Id.ToLower = "tzone://microsoft/utc" Then
                    Log.Error("Service_Appointments_Get_by_ItemID_With_ChangeKey - Timezone is tzone://Microsoft/Utc, now set manually")
                Else
                    Log.Error("Service_Appointments_Get_by_ItemID_With_ChangeKey - Timezone is Nothing, now set manually")
                End If

                If Not String.IsNullOrEmpty(sUserTimeZoneFromSubject) Then
                    Log.Debug("Service_Appointments_Get_by_ItemID_With_ChangeKey - Timezone set manually from sUserTimeZoneFromSubject")
                    myitem.UserTimezone = sUserTimeZoneFromSubject
                Else
                    Log.Debug("Service_Appointments_Get_by_ItemID_With_ChangeKey - Timezone set manually to W. Europe Standard Time")
                    myitem.UserTimezone = "W. Europe Standard Time"
                End If

            End If

            If myAP.InstanceType = InstanceType.Master Then

                Dim occurrence As New OccurrenceItemId(myAP.ItemId.Id, myAP.ItemId.ChangeKey)
                ' Probes occurrence indices 1 to 50; the first index that throws ends the search,
                ' so any occurrence beyond the first failing index is never checked.
                For i = 1 To 50
                    Try
                        occurrence.Index = i
                        Dim myItemX As New UserPropertiesInfo
                        myItemX = myitem.Clone

                        Dim myappointment = Service_Get_Item_Appointment(occurrence)

                        ' Both the ID and the change key must match, so a request carrying an
                        ' outdated change key finds nothing and returns Nothing.
                        If myappointment.ItemId.Id = item.ExchangeID AndAlso myappointment.ItemId.ChangeKey = item.ChangeKey Then

                            myItemX.From = myappointment.StartTime
                            myItemX.To = myappointment.EndTime
                            If myappointment.IsAllDayEvent Then
                                myItemX.To = myappointment.EndTime.AddDays(-1)
                            End If
                            myItemX.ExchangeID = myappointment.ItemId.Id
                            ' myitem.ExchangeID holds the master's ID, set from myAP above.
                            myItemX.MasterKey = myitem.ExchangeID
                            myItemX.ChangeKey = occurrence.ChangeKey

                            If Not String.IsNullOrEmpty(myItemX.TFrom) Then
                                Dim myTime = Split(myItemX.TFrom, ":")
                                Dim MyHours As Integer = CInt(myTime(0))
                                Dim MyMinutes As Integer = CInt(myTime(1))
                                myItemX.Switchfrom = New Date(myItemX.From.Ticks).Date.AddHours(MyHours).AddMinutes(MyMinutes)
                            Else
                                myItemX.Switchfrom = New Date(myItemX.From.Ticks).Date.AddHours(0).AddMinutes(0)
                            End If

                            If Not myItemX Is Nothing Then
                                Return myItemX
                            End If

                        End If

                    Catch ex_break As Exception
                        Exit For
                    End Try
                Next
            End If


        Catch exserver As Independentsoft.Exchange.ServiceRequestException
            ' Service and network errors are logged and rethrown as a plain Exception with the
            ' message; other exception types pass through unchanged.
            Log.Error("SRE: " & exserver.Message)
            Throw New Exception(exserver.Message.ToString)
        Catch ex As System.Net.WebException
            Log.Error(ex.Message & "")
            Throw New Exception(ex.Message.ToString)
        End Try

        Return Nothing
    End Function


End Class
