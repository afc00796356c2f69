' Fills Telerik RadComboBox controls for web forms with time zones and clock times, and preselects
' a value in each. Time-zone selection falls back to the server's local zone and then to the first
' item. fillTimeCombo lists whole hours, or half hours when GlobalSettings.HourMode is 30, and
' selects the slot at or after a given time. Each time-zone method logs its own duration in
' seconds.
Imports System.Web
Imports NLog
Imports Telerik.Web.UI

Namespace Services
Public Class WebFormHelperService


    Private Shared Log As Logger = LogManager.GetLogger("WebFormHelperService")
    ''' <summary>
    ''' Initialize the RadComboBox with all available Timezone Infos provided by the system
    ''' </summary>
    Public Shared Sub InitTimeZoneComboBox(timezoneComboBox As RadComboBox)
        Dim stw = Diagnostics.Stopwatch.StartNew
        ' Binds every system time zone, with DisplayName shown to the user and Id stored as the
        ' item value. SetSelectedTimezoneInComboBox later matches on that value.
        Dim allTimeZones = System.TimeZoneInfo.GetSystemTimeZones()
        timezoneComboBox.DataSource = allTimeZones
        timezoneComboBox.DataTextField = "DisplayName"
        timezoneComboBox.DataValueField = "Id"
        timezoneComboBox.DataBind()
        Log.Debug($"WebFormHelperService->InitTimeZoneComboBox: End in {stw.Elapsed.TotalMilliseconds / 1000:0.00} seconds")
    End Sub

    Public Shared Sub SetSelectedTimezoneInComboBox(timezoneComboBox As RadComboBox, sTimezoneID As String)
        Dim stw = Diagnostics.Stopwatch.StartNew
        Try
            If String.IsNullOrEmpty(sTimezoneID) Then
                sTimezoneID = TimeZoneInfo.Local.Id
            End If
            ' If no item has this Id, FindItemByValue gives Nothing and the resulting exception is
            ' only logged.
            timezoneComboBox.FindItemByValue(sTimezoneID).Selected = True
        Catch ex As Exception
            Log.Debug("default.aspx SetTimezoneInCTZCombo Error: " & ex.ToString)
        Finally
            ' Ensures some item is selected even after a failed lookup. This assumes the box has
            ' at least one item.
            If timezoneComboBox.SelectedIndex = -1 Then
                timezoneComboBox.SelectedIndex = 0
            End If
        End Try
        Log.Debug($"WebFormHelperService->SetSelectedTimezoneInComboBox: End in {stw.Elapsed.TotalMilliseconds / 1000:0.00} seconds")
    End Sub

    Public Shared Sub SetSelectedTimezoneFromUserData(timezoneComboBox As RadComboBox)
        Dim stw = Diagnostics.Stopwatch.StartNew
        ' Always passes the server's local time zone Id, so the selection does not depend on any
        ' user setting.
        Dim sTimezoneID As String = TimeZoneInfo.Local.Id
        SetSelectedTimezoneInComboBox(timezoneComboBox, sTimezoneID)
        Log.Debug($"WebFormHelperService->SetSelectedTimezoneFromUserData: End in {stw.Elapsed.TotalMilliseconds / 1000:0.00} seconds")
    End Sub

    '   Fill Starttime and  Endtime ComboBox
    Public Shared Sub fillTimeCombo(cbo As RadComboBox, iTdiff As Integer, timeToSet As String)
        ' Appends 24 whole-hour entries, or 48 with the half-hour entries, to any items already
        ' present. Text and value are identical, as in "07:00".
        Dim elem As Integer = 0
        While elem < 24
            cbo.Items.Add(New RadComboBoxItem(elem.ToString("00") & ":00", elem.ToString("00") & ":00"))
            If gSettings.GlobalSettings.HourMode = 30 Then
                cbo.Items.Add(New RadComboBoxItem(elem.ToString("00") & ":30", elem.ToString("00") & ":30"))
            End If
            elem = elem + 1
        End While
        Dim iHour As Integer
        Dim timeM As String
        Dim iMinute As Integer
        If Not String.IsNullOrEmpty(timeToSet) Then
            Try
                ' Expects "HH:MM". Input without a colon or with non-numeric parts raises an
                ' exception, and the code falls back to the current hour shifted by iTdiff.
                Dim arTime As String() = timeToSet.Split(":"c)
                iHour = Convert.ToInt32(arTime(0))
                iMinute = Convert.ToInt32(arTime(1))
            Catch ex As Exception
                iHour = Now.Hour + iTdiff
                iMinute = Now.Minute
            End Try
        Else
            iHour = Now.Hour + iTdiff
            iMinute = Now.Minute
        End If

        ' Rounds up to the next listed slot. With HourMode 30, minutes 1 to 30 become :30, and 31
        ' to 59 become the next hour's :00. Otherwise any nonzero minute moves to the next hour.
        ' Example: "23:45" becomes hour 24 at :00.
        If iMinute = 0 Then
            timeM = "00"
        ElseIf gSettings.GlobalSettings.HourMode = 30 Then
            If iMinute > 0 And iMinute <= 30 Then
                timeM = "30"
            Else
                timeM = "00"
                iHour = iHour + 1
            End If
        Else
            timeM = "00"
            iHour = iHour + 1
        End If

        ' Wraps the hour into 0 to 23, including negative values from iTdiff. Example: 24 gives 0
        ' and -1 gives 23, so "23:45" ends as "00:00".
        iHour = ((iHour Mod 24) + 24) Mod 24
        Dim time0 = iHour.ToString("00") & ":" & timeM
        Try
            ' Selection matches on display text. If no item matches, the exception is swallowed
            ' and the existing selection is left as it was.
            cbo.FindItemByText(time0).Selected = True
        Catch ex As Exception
        End Try
    End Sub


End Class
End Namespace
