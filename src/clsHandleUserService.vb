' Resets a user's out-of-office settings through a UserResource by switching them off and then
' back on, keeping their original mode. HandleOoFReset works on the OofUser and UserResource
' passed to it, not on those stored by the constructor. When the state is Enabled it disables,
' reads back and re-enables. When the state is Scheduled it does the same and also restores the
' saved Duration. Each write is followed by a GetOofSettings read that replaces user.OofSettings,
' and a read-back of None is retried for up to three attempts before EndWithSendEMailReport is
' called.
Imports Independentsoft.Exchange
Imports NLog

Public Class clsHandleUserService
    Private UserAppointments As New List(Of UserPropertiesInfo)
    Private _user As OofUser
    Private _resource As UserResource
    Private _processId As String
    Private Shared Log As Logger = LogManager.GetCurrentClassLogger()

    Dim oSyncTemplate As New Object
    ''' <summary>
    ''' DelayTime is passed to Delay between the disable write, its read-back and the re-enable. It
    ''' starts at 0, so a caller sets it before HandleOoFReset to get a real wait.
    ''' </summary>
    Public DelayTime As Integer
    Public NoMessageChange As Boolean
    Public Sub New(ByVal user As OofUser, ByVal resource As UserResource, ByVal ProcessId As String)


        _user = user
        _resource = resource
        ' Combines the given id with the user's mail, e.g. ProcessId 7 and Mail x give 7-x.
        _processId = ProcessId & "-" & user.Mail
        DelayTime = 0
        NoMessageChange = False
    End Sub
    Public Sub HandleOoFReset(ByVal user As OofUser, ByVal resource As UserResource)


        'User ist im EX Aktiv!!!
        If user.OofSettings.State = OutOfOfficeState.Enabled Then 'Out-of-Office state = aktiv
            Log.Info(String.Format("Reseting Out-of-Office state 200x: " & user.Mail))


            ' State is changed on the object already held in user.OofSettings. The reply messages
            ' are normalised before the write, so the disabled settings are sent with uniform line
            ' breaks.
            user.OofSettings.State = OutOfOfficeState.Disabled
            Try
                ' Turns CRLF, bare LF and bare CR each into Environment.NewLine. "a\r\nb" stays "a\r\nb",
                ' and a bare "a\nb" becomes "a\r\nb". A Nothing message throws, is logged, and left
                ' unchanged.
                user.OofSettings.ExternalReply.Message = user.OofSettings.ExternalReply.Message.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
                user.OofSettings.ExternalReply.Message = user.OofSettings.ExternalReply.Message.Replace(vbCr, Environment.NewLine)
            Catch ex As Exception
                Log.Error(String.Format("External-Reply NOTHING"))
            End Try
            Try
                ' This has its own Try, so a missing external reply does not stop the internal
                ' reply from being normalised.
                user.OofSettings.InternalReply.Message = user.OofSettings.InternalReply.Message.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
                user.OofSettings.InternalReply.Message = user.OofSettings.InternalReply.Message.Replace(vbCr, Environment.NewLine)
            Catch ex As Exception
                Log.Error(String.Format("Internal-Reply NOTHING"))
            End Try


            resource.SetOofSettings(user.OofSettings, gSettings.GlobalSettings)

            Delay(Me.DelayTime)
            ' The read-back replaces user.OofSettings with whatever GetOofSettings returns, so the
            ' re-enable loop below starts from the returned settings rather than from the local
            ' object.
            user.OofSettings = resource.GetOofSettings(False, gSettings.GlobalSettings)

            Log.Info("Out-of-Office state -- Should be Disabled: " & user.OofSettings.State.ToString & " Delay: " & Me.DelayTime.ToString)


            'Unter 2 Sek geht es nicht!!!
            Delay(Me.DelayTime)


            ' Attempt 1 writes and reads with no extra wait. Only a read-back of None counts as
            ' failure, so any other state ends the loop. Attempts 2 and 3 surround the write with
            ' Delay(2) calls. After a third None, TryTime becomes 4 and the loop stops.
            Dim TryTime As Integer = 1
            Do
                ' State must be set again on every pass, because the previous read-back replaced
                ' user.OofSettings.
                user.OofSettings.State = OutOfOfficeState.Enabled
                Log.Debug("Out-of-Office TryTime: " & TryTime.ToString)

                If TryTime > 1 Then
                    Delay(2)
                End If


                resource.SetOofSettings(user.OofSettings, gSettings.GlobalSettings)
                If TryTime > 1 Then
                    Delay(2)
                End If
                user.OofSettings = resource.GetOofSettings(False, gSettings.GlobalSettings)
                Log.Info(String.Format("Out-of-Office state -- Should be Enabled: {0}", user.OofSettings.State.ToString))
                If user.OofSettings.State = OutOfOfficeState.None Then
                    TryTime = TryTime + 1
                Else
                    Exit Do
                End If
            Loop While TryTime < 4
            ' Only a final None is reported. A read-back such as Disabled ends the loop and sends
            ' no report.
            If user.OofSettings.State = OutOfOfficeState.None Then
                EndWithSendEMailReport("user: " & user.Login & " Wrong State in OOF-Manager (Reset: Normal)", gSettings.GlobalSettings)
            End If
        End If


        ' This test sees the state left by the block above, so it is skipped after an Enabled
        ' reset whose read-back was not Scheduled.
        If user.OofSettings.State = OutOfOfficeState.Scheduled Then 'SCHEDULED
            Log.Debug(String.Format("Reseting SCHEDULED Out-of-Office state: " & user.Mail))

            ' Save keeps the settings read before the disable, so their Duration can be put back
            ' after each read-back has replaced user.OofSettings.
            Dim Save As Independentsoft.Exchange.OutOfOffice = user.OofSettings
            user.OofSettings.State = OutOfOfficeState.Disabled
            resource.SetOofSettings(user.OofSettings, gSettings.GlobalSettings)

            user.OofSettings = resource.GetOofSettings(False, gSettings.GlobalSettings)


            Log.Info("Out-of-Office state -- Should be Disabled: " & user.OofSettings.State.ToString & " Delay: " & Me.DelayTime.ToString)

            Delay(Me.DelayTime)

            'Unter 2 Sek geht es nicht!!!
            Dim TryTime As Integer = 1
            Do
                user.OofSettings.State = OutOfOfficeState.Scheduled
                ' Duration is reapplied on every pass, because each read-back at the end of a pass
                ' replaces user.OofSettings.
                user.OofSettings.Duration = Save.Duration
                Log.Debug("Out-of-Office TryTime: " & TryTime.ToString)

                If TryTime > 1 Then
                    Delay(2)
                End If

                resource.SetOofSettings(user.OofSettings, gSettings.GlobalSettings)
                If TryTime > 1 Then
                    Delay(2)
                End If

                user.OofSettings = resource.GetOofSettings(False, gSettings.GlobalSettings)
                Log.Info(String.Format("Out-of-Office state -- Should be Scheduled: {0}", user.OofSettings.State.ToString))
                If user.OofSettings.State = OutOfOfficeState.None Then
                    TryTime = TryTime + 1
                Else
                    Exit Do
                End If
            Loop While TryTime < 4
            If user.OofSettings.State = OutOfOfficeState.None Then
                EndWithSendEMailReport("user: " & user.Login & " Wrong State in OOF-Manager (Reset: Scheduled)", gSettings.GlobalSettings)
            End If
        End If
    End Sub
End Class
