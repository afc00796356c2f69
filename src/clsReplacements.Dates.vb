' Decides whether a date matches a schedule rule made of four strings: an ordinal (Every, First to
' Fourth, Last), a day kind (Day or a weekday name), an hour window and a month selection. GetDate
' checks the hour window first. It then applies either a date or date-range check, which decides
' alone, or the ordinal and weekday rules, calling GetNthDayOfNthWeek and LastDayOfMonth. Matches
' use equality with dt, so dt is expected to carry no time of day.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Web
Imports Newtonsoft.Json
Imports System.Net.Mail
Imports System.Web.Services.Protocols
Imports NLog
Imports SautinSoft.HtmlToRtf
Imports ExchangeWebServices365.EWS

Partial Public Class clsReplacements
    ''' <summary>
    ''' sDefinition needs at least four elements, and text is compared case-insensitively.
    ''' </summary>
    Public Shared Function GetDate(ByVal dt As Date, sDefinition As String()) As Boolean
        Dim sWhichMonth As String = sDefinition(0)
        Dim sDayWeekend As String = sDefinition(1)
        Dim sTimeRangeTo_ As String = sDefinition(2)
        Dim sSelectMonths As String = sDefinition(3)
        Dim fOK As Boolean = False

        If String.IsNullOrEmpty(sTimeRangeTo_) Then
            sTimeRangeTo_ = "24Hours"
        End If

        ' A value without a dash, such as "abc", is treated like "24Hours", which turns the hour
        ' window off.
        If sTimeRangeTo_.IndexOf("-") = -1 Then
            sTimeRangeTo_ = "24Hours"
        End If

        If sTimeRangeTo_.ToLower <> "24Hours".ToLower Then
            Dim aTime() As String = Split(sTimeRangeTo_, "-")
            Dim iHourFrom As Integer = aTime(0)
            Dim iHourTo As Integer = aTime(1)

            ' Lays the current clock time onto dt's date. For "9-17" at 10:30:15 this falls
            ' strictly between dt+9h and dt+17h and passes, while exactly 09:00:00 fails.
            Dim dtToday As DateTime = Now
            dtToday = dt.AddHours(dtToday.Hour)
            dtToday = dtToday.AddMinutes(Now.Minute)
            Dim dtTodaySeconds = dtToday.AddSeconds(Now.Second)
            If dtTodaySeconds > dt.AddHours(iHourFrom) And dtTodaySeconds < dt.AddHours(iHourTo) Then
                fOK = True
            End If
            ' Nothing converts to False for a Boolean return.
            If Not fOK Then
                Return Nothing
            End If
            fOK = False
        End If

        If String.IsNullOrEmpty(sSelectMonths) Then
            sSelectMonths = "Month"
        End If

        ' Any value other than "Month" is a single date or a "from-until" pair, and its result is
        ' final, so the ordinal and weekday parts are ignored.
        If sSelectMonths.ToLower <> "Month".ToLower Then

            Try
                Dim mDates() = sSelectMonths.Split("-")
                If mDates.Length > 1 Then
                    Dim dFrom As Date = CDate(mDates(0))
                    Dim dUntil As Date = CDate(mDates(1))
                    ' Both bounds are inclusive.
                    If dt >= dFrom And dt <= dUntil Then
                        fOK = True
                    End If

                Else
                    Dim dMonthsDates_ As Date = CDate(sSelectMonths)
                    If dMonthsDates_ = dt Then
                        fOK = True
                    End If
                End If
            Catch ex As Exception
                ' A part that CDate cannot parse makes the rule fail instead of throwing.
                fOK = False
            End Try
            Return fOK
        End If

        ' An unrecognised ordinal stays 0 and is handled like Every.
        Dim iNoWeekWeek As Integer = 0 ' first, second...

        Select Case sWhichMonth.ToLower
            Case "Every".ToLower
                iNoWeekWeek = 0 'no values
            Case "First".ToLower
                iNoWeekWeek = 1
            Case "Second".ToLower
                iNoWeekWeek = 2
            Case "Third".ToLower
                iNoWeekWeek = 3
            Case "Fourth".ToLower
                iNoWeekWeek = 4
            Case "Last".ToLower
                iNoWeekWeek = 5
        End Select

        ' Numbers follow the DayOfWeek enumeration, Sunday 0 to Saturday 6. An unrecognised name
        ' falls back to Monday, and "Day" gives -1, meaning any day.
        Dim iNoDayOfWeek As Integer = 1
        Select Case sDayWeekend.ToLower
            Case "Day".ToLower
                iNoDayOfWeek = -1
            Case "Sunday".ToLower
                iNoDayOfWeek = 0
            Case "Monday".ToLower
                iNoDayOfWeek = 1
            Case "Tuesday".ToLower
                iNoDayOfWeek = 2
            Case "Wednesday".ToLower
                iNoDayOfWeek = 3
            Case "Thursday".ToLower
                iNoDayOfWeek = 4
            Case "Friday".ToLower
                iNoDayOfWeek = 5
            Case "Saturday".ToLower
                iNoDayOfWeek = 6
        End Select

        If iNoWeekWeek > 0 Then ' month's selection is not any/every (1,2,...5)
            If iNoDayOfWeek >= 0 Then 'Month's selection is not day (-1) but sunday (0), monday (1)... saturday (6)
                ' Matches only when dt equals the computed date, which has a zero time part.
                Dim r = GetNthDayOfNthWeek(dt, iNoDayOfWeek, iNoWeekWeek)
                If r = dt Then
                    fOK = True
                End If
            Else ' Month's selection is a day in month, not a day of week in (first,second..last)
                ' With "Day", the ordinal selects a day number: First to Fourth mean days 1 to 4,
                ' and Last means the month's final day, such as 29 in a leap-year February.
                Select Case sWhichMonth.ToLower
                    Case "First".ToLower
                        If dt.Day = 1 Then
                            fOK = True
                        End If
                    Case "Second".ToLower
                        If dt.Day = 2 Then
                            fOK = True
                        End If
                    Case "Third".ToLower
                        If dt.Day = 3 Then
                            fOK = True
                        End If
                    Case "Fourth".ToLower
                        If dt.Day = 4 Then
                            fOK = True
                        End If
                    Case "Last".ToLower
                        Dim dmMonthLast As Date = LastDayOfMonth(dt)
                        If dt.Day = dmMonthLast.Day Then
                            fOK = True
                        End If
                End Select
            End If
        Else
            ' Reached only with the month selection "Month", because other values returned above,
            ' so Every with Day accepts every date.
            If sSelectMonths.ToLower = "Month".ToLower And sDayWeekend.ToLower = "day" And _
                sWhichMonth.ToLower = "every" Then
                Return True
            End If

            Dim myCal As CultureInfo = CultureInfo.CurrentCulture
            Dim day As DayOfWeek = myCal.Calendar.GetDayOfWeek(dt)
            Dim s4 As String = myCal.DateTimeFormat.GetDayName(day)

            ' With Day (-1) and an unrecognised ordinal, this never matches.
            If day = iNoDayOfWeek Then
                fOK = True
            End If

        End If


        Return fOK
    End Function


    ''' <summary>
    ''' The first occurrence is firstDayOfMonth plus 6 minus the weekday of the date DayofWeek+1
    ''' days earlier. If the 1st is a Wednesday and Monday (1) is wanted, two days earlier is a
    ''' Monday, 6-1=5, giving the 6th.
    ''' </summary>
    Private Shared Function GetNthDayOfNthWeek(ByVal dt As Date, ByVal DayofWeek As Integer, _
                              ByVal WhichWeek As Integer) As Date
        ' DayofWeek: 0 (sunday), 1 (monday),...
        ' WhichWeek: 1 (first), 2 (second),.. 4, last

        ' Get first day of the month
        Dim firstDayOfMonth As Date = DateSerial(dt.Year, dt.Month, 1)

        ' Get first occurence of the weekday
        Dim firstWeekDayOccurence As Date = firstDayOfMonth.AddDays(6 - _
            firstDayOfMonth.AddDays(0 - (DayofWeek + 1)).DayOfWeek)

        ' Add the weeks to get to the week required
        Dim nthWeekDay As Date = firstWeekDayOccurence.AddDays((WhichWeek - 1) * 7)

        ' If the nthWeekDay falls in the next month then the requested week is not valid
        ' Handles case where the last week is being requested and 1 week may not be enough
        '    e.g. last Wednesday, last week may yield nothing, so another week needs to be subtracted
        If nthWeekDay >= firstDayOfMonth.AddMonths(1) Then
            ' Only WhichWeek 5 can overflow, since the latest first occurrence is the 7th and 7+21
            ' is the 28th. In a 28-day February starting on Monday, the first Wednesday is the
            ' 3rd, +28 reaches 3 March, and stepping back gives 24 February.
            nthWeekDay = nthWeekDay.AddDays(-7)
        End If

        Return nthWeekDay
    End Function

    ''' <summary>
    ''' DaysInMonth makes leap years yield 29 February, and the result is at midnight.
    ''' </summary>
    Private Shared Function LastDayOfMonth(ByVal aDate As DateTime) As DateTime
        Return New DateTime(aDate.Year, aDate.Month, DateTime.DaysInMonth(aDate.Year, aDate.Month))
    End Function

End Class
