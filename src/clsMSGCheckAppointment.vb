' Decides, from a user's stored appointment data, whether the current moment or a given moment
' still falls inside the appointment window. Two of the checks compare UserPropertiesInfo dates
' directly with DateTime.UtcNow. The third converts a given local time and the schedule end,
' optionally extended by an H:mm time of day, to UTC through the user's time zone. Each method
' logs its inputs through NLog and returns False when an exception is caught.
Imports NLog
Imports Independentsoft.Exchange

Public Class clsMSGCheckAppointment
    Private Shared Log As NLog.Logger = LogManager.GetLogger("clsMSGCheckAppointment")

    ''' <summary>
    ''' Returns True exactly when DateTime.UtcNow lies between Switchfrom and the last second of the
    ''' To day. When Switchfrom is later than From, the window starts at Switchfrom. Otherwise From
    ''' is not earlier than Switchfrom, so the From test adds no case. Dates are compared without
    ''' conversion, so they must already be UTC.
    ''' </summary>
    Public Shared Function CheckIf_Appointment_IsInTime(info As UserPropertiesInfo, ByVal TimeValue As DateTime) As Boolean
        Try
            Dim fUtc As DateTime = info.From
            ' Adding 23:59:59 makes the whole To day count, e.g. a To of day D at 00:00 gives D at
            ' 23:59:59.
            Dim tUtc As DateTime = info.To.AddHours(23).AddMinutes(59).AddSeconds(59)
            Dim sUtc As DateTime = info.Switchfrom
            Dim nUtc As DateTime = DateTime.UtcNow

            Log.Debug(String.Format("CheckIf_Appointment_IsInTime TimeRight Now: {0} FROM fUTC: {1} TO tUTC: {2} --- sUTC: {3}", nUtc, fUtc, tUtc, sUtc))
            'Prüfung ob im Zeitfenster liegt.
            If sUtc > fUtc Then
                If nUtc >= sUtc AndAlso nUtc <= tUtc Then
                    Return True
                End If
            Else
                If nUtc >= sUtc AndAlso nUtc <= tUtc Then
                    Return True
                Else
                    If nUtc >= fUtc AndAlso nUtc <= tUtc Then
                        Return True
                    End If
                End If
            End If
            Return False
        Catch ex As Exception
            ' The exception is only logged, and the function then ends without a Return, which in
            ' Visual Basic yields False.
            Log.Error("ERROR CheckIf_Appointment_IsInTime: EX: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike CheckIf_Appointment_IsInTime, To is not extended to the end of its day, so a To of
    ''' midnight today gives False for the rest of today. A To equal to now still counts as in time.
    ''' </summary>
    Public Shared Function CheckIf_Appointment_EndTime_IsInTime(info As UserPropertiesInfo, ByVal TimeValue As DateTime) As Boolean
        Try
            Dim nUtc As DateTime = DateTime.UtcNow
            Dim tUtc As DateTime = info.To
            Log.Debug("BatchUserProcessor->CheckIf_Appointment_EndTime_IsInTime : " & tUtc & "Now: " & nUtc)


            If tUtc >= nUtc Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Log.Error("ERROR CheckIf_Appointment_EndTime_IsInTime: EX: " & ex.Message)
        End Try
    End Function
    Public Shared Function CheckIf_Appointment_EndTime_IsInCurrentDay(info As UserPropertiesInfo, ByVal dateToCheck As DateTime) As Boolean
        Try
            Dim timezone As String
            timezone = info.UserTimezone
            If String.IsNullOrEmpty(timezone) Then
                ' An empty UserTimezone falls back to this Windows time zone id. An id the system
                ' does not know makes FindSystemTimeZoneById throw, which the outer Catch logs
                ' before the method returns False.
                timezone = "W. Europe Standard Time"
            End If

            Log.Debug("BatchUserProcessor->CheckIf_Appointment_EndTime_IsInCurrentDay GetTimezoneDefinition for: " & timezone)
            Dim tz As System.TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(timezone)

            If Not tz Is Nothing Then

                Dim tInfoTo As DateTime
                Try
                    ' dateToCheck is treated as local time. A conversion that ConvertTimeToUtc
                    ' rejects, such as one for an invalid local time, sends control to the inner
                    ' Catch, which returns False.
                    dateToCheck = System.TimeZoneInfo.ConvertTimeToUtc(dateToCheck, TimeZoneInfo.Local)

                    If tz.Id = TimeZoneInfo.Local.Id Then
                        ' if timezones are equal, use Local
                        tInfoTo = System.TimeZoneInfo.ConvertTimeToUtc(info.ScheduleControlTo, TimeZoneInfo.Local)
                    Else
                        ' if ScheduleTimezone id is different from the local, use its definition
                        tInfoTo = System.TimeZoneInfo.ConvertTimeToUtc(info.ScheduleControlTo, tz)
                    End If

                    'Punkt: Geben seinen Termin ein Bis (14.Aug) heute ist der 02.Aug: Auslösung des OOFS am 02.Aug
                    'Jetzt müssen wir täglich Prüfen ob der Termin abgelaufen ist. wenn ja dann reset
                    If Not String.IsNullOrEmpty(info.TTo) Then
                        ' TTo must be "H:mm"; a missing minutes part or non-numeric text throws
                        ' and returns False. The hours and minutes are added to the local
                        ' value before it is converted to UTC, e.g. "17:30" moves 14 Aug 00:00
                        ' local to 14 Aug 17:30 local.
                        Dim xx() As String = Split(info.TTo, ":")
                        Dim hour As Integer = CInt(xx(0))
                        Dim minutes As Integer = CInt(xx(1))
                        Dim localTo As DateTime = info.ScheduleControlTo.AddHours(hour).AddMinutes(minutes)
                        If tz.Id = TimeZoneInfo.Local.Id Then
                            tInfoTo = System.TimeZoneInfo.ConvertTimeToUtc(localTo, TimeZoneInfo.Local)
                        Else
                            tInfoTo = System.TimeZoneInfo.ConvertTimeToUtc(localTo, tz)
                        End If
                        Log.Debug(String.Format("CheckIf_Appointment_EndTime_IsInTime - TimeRightNow {0} Info.TO {1}. ", dateToCheck, tInfoTo))
                    End If
                Catch ex As Exception
                    Log.Error("ERROR CheckIf_Appointment_EndTime_IsInCurrentDay EX: " & ex.Message)
                    Return False
                End Try
                ' The end counts only if it is at least one second after dateToCheck, e.g. an end
                ' of 17:30:00 UTC gives True at 17:29:59 and False at 17:30:00. Without TTo, the
                ' end is ScheduleControlTo itself, so a date-only value ends at its own midnight.
                If tInfoTo.AddSeconds(-1) >= dateToCheck Then

                    Return True

                End If
            Else
                Log.Error("ERROR CheckIf_Appointment_EndTime_IsInTime: nothing")
            End If

            Return False
        Catch ex As Exception
            ' After logging, the method ends without a Return, so it yields False.
            Log.Error("ERROR CheckIf_Appointment_EndTime_IsInTime: EX: " & ex.Message)
        End Try
    End Function

End Class
