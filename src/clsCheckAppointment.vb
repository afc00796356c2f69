' Decides whether the current moment, or a given date, falls inside the time window stored in a
' UserPropertiesInfo. Each function resolves the user's time zone name, defaulting to W. Europe
' Standard Time, and looks it up through gSettings.cWS.GetTimeZoneDefinitionFromId. It then maps
' the returned id to a system TimeZoneInfo, converts the window bounds to UTC and compares them
' with DateTime.UtcNow or the supplied date. The functions share no state apart from the logger.
' Each one logs and yields False when the zone is not found or an exception escapes, since a
' Boolean function that leaves through its Catch returns False.
Imports Independentsoft.Exchange

Public Class clsCheckAppointment
    Private Shared Log As NLog.Logger = NLog.LogManager.GetLogger("clsCheckAppointment")
    ''' <summary>
    ''' Builds the window from the calendar days of From and To plus the optional 'HH:mm' strings
    ''' TFrom and TTo, all read as user-zone time; with CheckSwitchFrom, Switchfrom also takes part
    ''' as a start bound.
    ''' </summary>
    Public Shared Function CheckIf_Appointment_IsInTime_WithDateTime(info As UserPropertiesInfo, TimeValue As DateTime, CheckSwitchFrom As Boolean) As Boolean
        Dim TimeRigtNow As DateTime
        Dim dTimeZoneDef As TimeZoneDefinition
        Dim dTZi As TimeZoneInfo
        Dim sTimezone As String
        Dim fUTC As DateTime
        Dim fDS As DateTime
        Dim tDS As DateTime
        Dim tUTC As DateTime
        Dim dST As DateTime
        Dim dSS As DateTime
        Dim sTS As String
        Dim splitme As String()
        Dim ex As Exception
        Try

            sTimezone = info.UserTimezone
            If String.IsNullOrEmpty(sTimezone) Then
                sTimezone = "W. Europe Standard Time"
            End If

            Log.Debug("BatchUserProcessor->CheckIf_Appointment_EndTime_IsInTime GetTimezoneDefinition for: " & sTimezone)

            ' The definition only confirms that the zone exists and supplies its Id; a zone id the
            ' server does not know makes FindSystemTimeZoneById throw, which ends in the outer
            ' Catch.
            dTimeZoneDef = gSettings.cWS.GetTimeZoneDefinitionFromId(sTimezone)
            ' Any time of day in From and To is dropped here.
            fDS = New DateTime(Year(info.From), Month(info.From), Microsoft.VisualBasic.Day(info.From))
            tDS = New DateTime(Year(info.To), Month(info.To), Microsoft.VisualBasic.Day(info.To))
            ' For an out-of-office window without an end time, the end becomes 23:59:59 on the To
            ' day so the whole last day counts; otherwise an empty TTo leaves the end at midnight
            ' at the start of that day.
            If info.OutOfOffice = True Then
                If String.IsNullOrEmpty(info.TTo) Then
                    tDS = tDS.AddHours(23)
                    tDS = tDS.AddMinutes(59)
                    tDS = tDS.AddSeconds(59)
                End If
            End If
            If dTimeZoneDef IsNot Nothing Then
                dTZi = TimeZoneInfo.FindSystemTimeZoneById(dTimeZoneDef.Id)
                TimeRigtNow = DateTime.UtcNow

                ' fUTC starts as the From day at midnight, so an empty TFrom means the window
                ' opens at 00:00 user time.
                fUTC = New DateTime(fDS.Ticks)
                Try
                    If Not String.IsNullOrEmpty(info.TFrom) Then
                        ' TFrom must look like 'H:mm' or 'HH:mm'; '08:30' adds 8 hours and 30
                        ' minutes. A value without a colon, or with non-numeric parts, throws
                        ' here, is logged, and fUTC stays unconverted.
                        splitme = Split(info.TFrom, ":")
                        Dim hour1 As Integer = splitme(0)
                        Dim minute As Integer = splitme(1)
                        fUTC = New DateTime(fUTC.Year, fUTC.Month, fUTC.Day)
                        fUTC = fUTC.AddHours(hour1)
                        fUTC = fUTC.AddMinutes(minute)
                    End If
                    ' New DateTime(Ticks) has Kind Unspecified, which ConvertTimeToUtc reads as
                    ' time in dTZi; 08:30 in W. Europe Standard Time in winter (UTC+1) becomes
                    ' 07:30 UTC.
                    fUTC = TimeZoneInfo.ConvertTimeToUtc(New DateTime(fUTC.Ticks), dTZi)
                Catch ex
                    Log.Error("CheckIf_Appointment_IsInTime 2: EX: " & ex.Message)
                End Try

                ' The end follows the same steps as the start; the 23:59:59 set above only
                ' survives into the conversion when TTo is empty.
                tUTC = New DateTime(tDS.Ticks)
                Try
                    If Not String.IsNullOrEmpty(info.TTo) Then
                        splitme = Split(info.TTo, ":")
                        Dim hour1 As Integer = splitme(0)
                        Dim minute As Integer = splitme(1)
                        tUTC = New DateTime(tUTC.Year, tUTC.Month, tUTC.Day)
                        tUTC = tUTC.AddHours(hour1)
                        tUTC = tUTC.AddMinutes(minute)
                    End If
                    tUTC = TimeZoneInfo.ConvertTimeToUtc(New DateTime(tUTC.Ticks), dTZi)
                Catch ex
                    Log.Error("CheckIf_Appointment_IsInTime 2: EX: " & ex.Message)
                End Try


                Log.Debug($"CheckIf_Appointment_EndTime_IsInTime - TimeRightNow {TimeRigtNow} TO {tUTC} - CheckSwitchFrom: {CheckSwitchFrom}.")

                If CheckSwitchFrom Then
                    dSS = New DateTime(Year(info.Switchfrom), Month(info.Switchfrom), Microsoft.VisualBasic.Day(info.Switchfrom))
                    ' Switchfrom's own hour and minute are formatted as 'HH:mm' and parsed back,
                    ' so its seconds and fractions are dropped before dST is converted from the
                    ' user zone to UTC.
                    sTS = info.Switchfrom.Hour.ToString("00") & ":" & info.Switchfrom.Minute.ToString("00")
                    dST = New DateTime(dSS.Ticks)
                    Try
                        If Not String.IsNullOrEmpty(sTS) Then
                            splitme = Split(sTS, ":")
                            Dim hour As Integer = splitme(0)
                            Dim minute As Integer = splitme(1)
                            dST = New DateTime(dST.Year, dST.Month, dST.Day)
                            dST = dST.AddHours(hour)
                            dST = dST.AddMinutes(minute)

                            dST = TimeZoneInfo.ConvertTimeToUtc(dST, dTZi)
                        End If

                    Catch ex
                        Log.Error("CheckIf_Appointment_IsInTime 3: EX: " & ex.Message)
                    End Try
                End If

                Log.Debug($"CheckIf_Appointment_IsInTime TimeRight Now: {TimeRigtNow} FROM fUTC: {fUTC} TO tUTC: {tUTC} --- sUTC: {dST}")
                ' With CheckSwitchFrom, both branches together return True exactly when dST <= now
                ' <= tUTC, because when dST <= fUTC the later [fUTC, tUTC] test covers only part
                ' of that range. Without it, the window is fUTC to tUTC, bounds included.
                If CheckSwitchFrom = True Then
                    If dST > fUTC Then
                        If ((TimeRigtNow < dST) OrElse (TimeRigtNow > tUTC)) Then
                        Else
                            Return True
                        End If
                    Else
                        If ((TimeRigtNow >= dST) AndAlso (TimeRigtNow <= tUTC)) Then
                            Return True
                        Else
                            If ((TimeRigtNow < fUTC) OrElse (TimeRigtNow > tUTC)) Then
                            Else
                                Return True
                            End If
                        End If
                    End If
                Else
                    If ((TimeRigtNow < fUTC) OrElse (TimeRigtNow > tUTC)) Then
                    Else
                        Return True
                    End If
                End If

            Else
                Log.Error("CheckIf_Appointment_EndTime_IsInTime: nothing")
            End If
            ' Reached when now lies outside the window or no time zone definition was found.
            Return False
        Catch ex1 As Exception
            Log.Error("CheckIf_Appointment_EndTime_IsInTime: EX: " & ex1.Message)
        End Try
    End Function
    ''' <summary>
    ''' Converts the full From, To and Switchfrom values, times included, to UTC instead of
    ''' rebuilding them from TFrom and TTo, and always applies the Switchfrom start.
    ''' </summary>
    Public Shared Function CheckIf__Appointment_IsInTime(info As UserPropertiesInfo, TimeValue As DateTime) As Boolean
        Dim TimeRigtNow As DateTime
        Dim dTimeZoneDef As TimeZoneDefinition
        Dim dTZi As TimeZoneInfo
        Dim sTimezone As String
        Dim fUTC As DateTime
        Dim tUTC As DateTime
        Dim dST As DateTime
        Try

            sTimezone = info.UserTimezone
            If String.IsNullOrEmpty(sTimezone) Then
                sTimezone = "W. Europe Standard Time"
            End If

            Log.Debug("BatchUserProcessor->CheckIf_Appointment_IsInTime GetTimezoneDefinition for: " & sTimezone)

            dTimeZoneDef = gSettings.cWS.GetTimeZoneDefinitionFromId(sTimezone)
            If dTimeZoneDef IsNot Nothing Then
                dTZi = TimeZoneInfo.FindSystemTimeZoneById(dTimeZoneDef.Id)
                Try
                    ' When the user's zone is the server's local zone, the value is converted from
                    ' local time; otherwise an Unspecified value is read as user-zone time, and a
                    ' value whose Kind is Utc or Local is used unchanged.
                    If dTZi.Id = TimeZoneInfo.Local.Id Then
                        fUTC = TimeZoneInfo.ConvertTimeToUtc(info.From, TimeZoneInfo.Local)
                    Else
                        If info.From.Kind = DateTimeKind.Unspecified Then
                            fUTC = TimeZoneInfo.ConvertTimeBySystemTimeZoneId(info.From, dTZi.Id, TimeZoneInfo.Utc.Id)
                        Else
                            fUTC = info.From
                        End If
                    End If
                Catch ex1 As Exception
                    ' If conversion throws, a second try reads the value as server-local time; if
                    ' that fails too, only the first exception is logged and fUTC keeps DateTime's
                    ' default value.
                    Try
                        Log.Warn("Warning CheckIf_Appointment_IsInTime Handle 1 Ex with TIMEZONEINFO.LOCAL " & dTZi.Id & " --- " & info.From.ToString & " --- " & TimeZoneInfo.Local.Id)
                        fUTC = TimeZoneInfo.ConvertTimeToUtc(info.From, TimeZoneInfo.Local)
                    Catch ex2 As Exception
                        Log.Error("ERROR CheckIf_Appointment_IsInTime 1: EX: " & ex1.Message)
                    End Try

                End Try


                Try
                    If dTZi.Id = TimeZoneInfo.Local.Id Then
                        tUTC = TimeZoneInfo.ConvertTimeToUtc(info.To, TimeZoneInfo.Local)
                    Else
                        If info.To.Kind = DateTimeKind.Unspecified Then
                            tUTC = TimeZoneInfo.ConvertTimeBySystemTimeZoneId(info.To, dTZi.Id, TimeZoneInfo.Utc.Id)
                        Else
                            tUTC = info.To
                        End If
                    End If

                Catch ex1 As Exception
                    Try
                        Log.Warn("Warning CheckIf_Appointment_IsInTime Handle 2 Ex with TIMEZONEINFO.LOCAL" & dTZi.Id & " --- " & info.To.ToString & " --- " & TimeZoneInfo.Local.Id)
                        tUTC = TimeZoneInfo.ConvertTimeToUtc(info.To, TimeZoneInfo.Local)
                    Catch ex2 As Exception
                        Log.Error("ERROR CheckIf_Appointment_IsInTime 2: EX: " & ex1.Message)
                    End Try

                End Try
                ' The end is pushed to the last second of the To day: To at 00:00 in a UTC+1 zone
                ' converts to 23:00 UTC the day before, and adding 23:59:59 gives 22:59:59 UTC,
                ' which is 23:59:59 user time.
                tUTC = tUTC.AddHours(23)
                tUTC = tUTC.AddMinutes(59)
                tUTC = tUTC.AddSeconds(59)

                ' Switchfrom goes through the same conversion and fallback as From.
                Try
                    If dTZi.Id = TimeZoneInfo.Local.Id Then
                        dST = TimeZoneInfo.ConvertTimeToUtc(info.Switchfrom, TimeZoneInfo.Local)
                    Else
                        If info.Switchfrom.Kind = DateTimeKind.Unspecified Then
                            dST = TimeZoneInfo.ConvertTimeBySystemTimeZoneId(info.Switchfrom, dTZi.Id, TimeZoneInfo.Utc.Id)
                        Else
                            dST = info.Switchfrom
                        End If
                    End If
                Catch ex1 As Exception
                    Try
                        Log.Warn("Warning CheckIf_Appointment_IsInTime Handle 3 Ex with TIMEZONEINFO.LOCAL " & dTZi.Id & " --- " & info.To.ToString & " --- " & TimeZoneInfo.Local.Id)
                        dST = TimeZoneInfo.ConvertTimeToUtc(info.Switchfrom, TimeZoneInfo.Local)
                    Catch ex2 As Exception
                        Log.Error("ERROR CheckIf_Appointment_IsInTime 3: EX: " & ex1.Message)
                    End Try
                End Try

                TimeRigtNow = DateTime.UtcNow
                Log.Debug($"CheckIf_Appointment_IsInTime TimeRight Now: {TimeRigtNow} FROM fUTC: {fUTC} TO tUTC: {tUTC} --- sUTC: {dST}")

                ' Same decision as the switch case of CheckIf_Appointment_IsInTime_WithDateTime:
                ' True exactly when dST <= now <= tUTC.
                If dST > fUTC Then
                    If ((TimeRigtNow < dST) OrElse (TimeRigtNow > tUTC)) Then
                    Else
                        Return True
                    End If
                Else
                    If ((TimeRigtNow >= dST) AndAlso (TimeRigtNow <= tUTC)) Then
                        Return True
                    Else
                        If ((TimeRigtNow < fUTC) OrElse (TimeRigtNow > tUTC)) Then
                        Else
                            Return True
                        End If
                    End If
                End If


            Else
                Log.Error("ERROR CheckIf_Appointment_IsInTime: nothing")
            End If
            Return False
        Catch ex1 As Exception
            Log.Error("ERROR CheckIf_Appointment_IsInTime: EX: " & ex1.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns True while the end of the window, To plus the optional TTo offset, has not yet
    ''' passed in UTC.
    ''' </summary>
    Public Shared Function CheckIf_Appointment_EndTime_IsInTime(info As UserPropertiesInfo, TimeValue As DateTime) As Boolean
        Dim TimeRigtNow As DateTime
        Dim dTimeZoneDef As TimeZoneDefinition
        Dim dTZi As TimeZoneInfo
        Dim sTimezone As String
        Dim tUTC As DateTime
        Dim splitme As String()
        Try

            sTimezone = info.UserTimezone
            If String.IsNullOrEmpty(sTimezone) Then
                sTimezone = "W. Europe Standard Time"
            End If

            Log.Debug("BatchUserProcessor->CheckIf_Appointment_EndTime_IsInTime GetTimezoneDefinition for: " & sTimezone)

            dTimeZoneDef = gSettings.cWS.GetTimeZoneDefinitionFromId(sTimezone)
            If dTimeZoneDef IsNot Nothing Then
                TimeRigtNow = DateTime.UtcNow

                dTZi = TimeZoneInfo.FindSystemTimeZoneById(dTimeZoneDef.Id)
                ' TTo is added to the whole To value, so a time of day already in To is kept and
                ' the offset goes on top; '17:30' on a midnight To gives 17:30.
                tUTC = info.To
                If Not String.IsNullOrEmpty(info.TTo) Then
                    splitme = Split(info.TTo, ":")
                    Dim hour As Integer = splitme(0)
                    Dim minute As Integer = splitme(1)
                    tUTC = tUTC.AddHours(hour)
                    tUTC = tUTC.AddMinutes(minute)
                    Log.Debug($"CheckIf_Appointment_EndTime_IsInTime - TimeRightNow {TimeRigtNow} Info.TO {tUTC}. ")
                End If

                Try
                    ' In the server-zone case the TTo-adjusted value is converted. Otherwise
                    ' the TTo-adjusted value is converted or passed through according to its Kind.
                    If dTZi.Id = TimeZoneInfo.Local.Id Then
                        tUTC = TimeZoneInfo.ConvertTimeToUtc(tUTC, TimeZoneInfo.Local)
                    Else
                        ' AddHours and AddMinutes keep the Kind of info.To, so testing info.To
                        ' here matches tUTC's Kind; Utc or Local values skip conversion.
                        If info.To.Kind = DateTimeKind.Unspecified Then
                            tUTC = TimeZoneInfo.ConvertTimeBySystemTimeZoneId(tUTC, dTZi.Id, TimeZoneInfo.Utc.Id)
                        End If
                    End If

                Catch ex1 As Exception
                    ' The fallback reads the already adjusted tUTC as server-local time.
                    Try
                        Log.Warn("Warning CheckIf_Appointment_IsInTime Handle 2 Ex with TIMEZONEINFO.LOCAL  " & dTZi.Id & " --- " & info.To.ToString & " --- " & TimeZoneInfo.Local.Id)
                        tUTC = TimeZoneInfo.ConvertTimeToUtc(tUTC, TimeZoneInfo.Local)
                    Catch ex2 As Exception
                        Log.Error("ERROR CheckIf_Appointment_IsInTime 2: EX: " & ex1.Message)
                    End Try

                End Try
                Log.Debug("BatchUserProcessor->CheckIf_Appointment_EndTime_IsInTime : " & tUTC & "Now: " & TimeRigtNow)
                ' An end equal to now still counts as in time; only an end strictly before now
                ' returns False.
                If (tUTC < TimeRigtNow) Then
                Else
                    Return True
                End If
            Else
                Log.Error("ERROR CheckIf_Appointment_EndTime_IsInTime: nothing")
            End If
            Return False
        Catch ex1 As Exception
            Log.Error("ERROR CheckIf_Appointment_EndTime_IsInTime: EX: " & ex1.Message)
        End Try
    End Function
    ''' <summary>
    ''' Compares the schedule end, ScheduleControlTo plus the optional TTo offset, with dateToCheck,
    ''' and returns True only when the end lies at least one second after it.
    ''' </summary>
    Public Shared Function CheckIf_Appointment_EndTime_IsInCurrentDay(info As UserPropertiesInfo, dateToCheck As Date) As Boolean
        Dim dTimeZoneDef As TimeZoneDefinition
        Dim dTZi As TimeZoneInfo
        Dim sTimezone As String
        Dim tUTC As DateTime
        Dim splitme As String()
        Try

            sTimezone = info.UserTimezone
            If String.IsNullOrEmpty(sTimezone) Then
                sTimezone = "W. Europe Standard Time"
            End If

            Log.Debug("BatchUserProcessor->CheckIf_Appointment_EndTime_IsInCurrentDay GetTimezoneDefinition for: " & sTimezone)

            dTimeZoneDef = gSettings.cWS.GetTimeZoneDefinitionFromId(sTimezone)
            If dTimeZoneDef IsNot Nothing Then
                dTZi = TimeZoneInfo.FindSystemTimeZoneById(dTimeZoneDef.Id)
                Try
                    ' dateToCheck is read as server-local time. ConvertTimeToUtc throws when a
                    ' value's Kind does not fit the zone it is converted from, here or for
                    ' ScheduleControlTo below, and any such exception returns False through the
                    ' Catch.
                    dateToCheck = TimeZoneInfo.ConvertTimeToUtc(dateToCheck, TimeZoneInfo.Local)
                    If dTZi.Id = TimeZoneInfo.Local.Id Then
                        tUTC = TimeZoneInfo.ConvertTimeToUtc(info.ScheduleControlTo, TimeZoneInfo.Local)
                    Else
                        ' ScheduleControlTo is read as user-zone time, and TTo is added to it
                        ' before it is converted.
                        tUTC = TimeZoneInfo.ConvertTimeToUtc(info.ScheduleControlTo, dTZi)
                    End If
                    ' ScheduleControlTo at midnight with TTo '16:00' in a UTC+1 zone gives 15:00
                    ' UTC.
                    If Not String.IsNullOrEmpty(info.TTo) Then
                        splitme = Split(info.TTo, ":")
                        Dim hour As Integer = splitme(0)
                        Dim minute As Integer = splitme(1)
                        Dim localTo As DateTime = info.ScheduleControlTo.AddHours(hour).AddMinutes(minute)
                        tUTC = If(dTZi.Id = TimeZoneInfo.Local.Id, TimeZoneInfo.ConvertTimeToUtc(localTo, TimeZoneInfo.Local), TimeZoneInfo.ConvertTimeToUtc(localTo, dTZi))
                        Log.Debug($"CheckIf_Appointment_EndTime_IsInTime - TimeRightNow {dateToCheck} Info.TO {tUTC}. ")
                    End If

                Catch ex1 As Exception
                    Log.Error("ERROR CheckIf_Appointment_EndTime_IsInCurrentDay EX: " & ex1.Message)
                    Return False
                End Try

                ' Subtracting one second makes the test strict: with an end of 17:00:00 UTC, a
                ' dateToCheck of 16:59:59 returns True and one of 17:00:00 returns False.
                If (tUTC.AddSeconds(-1) < dateToCheck) Then
                Else
                    Return True
                End If
            Else
                Log.Error("ERROR CheckIf_Appointment_EndTime_IsInTime: nothing")
            End If
            Return False
        Catch ex1 As Exception
            Log.Error("ERROR CheckIf_Appointment_EndTime_IsInTime: EX: " & ex1.Message)
        End Try
    End Function

End Class
