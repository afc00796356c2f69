' Builds per-user out-of-office data from Microsoft Graph and fills template text with values
' taken from a file name and user data. GetUserDataMSG reads a user's profile, group memberships
' and mailbox automatic-reply settings and maps them onto an OofUser. SetValuesForForwarding
' reuses it to copy an alternate recipient's details into a user, and ProcessUser runs it for one
' user before handing off to the out-of-office handling and forwarding reset. CheckReturnDate and
' CheckUntilDate walk an appointment list to push a date past back-to-back absences.
' MakeReplacementsAfterConvert replaces @@ placeholders in converted template text, and
' ErrorMessages must hold a list before ProcessUser adds to it.
Partial Public Class clsMSGOoFService

    Private _errorMessages As Generic.List(Of String)
    Private _infoMessages As Generic.List(Of String)

#Region "Methods"
    Private Function MakeReplacementsAfterConvert(ByVal myExtension As myFormat, ByVal FilenameSave As String, ByVal g As String, ByVal cUser As OofUser, mySettings As clsCISignSettings) As String
        Try
            'DoAutoReplacements für user
            Dim fitem As String = FilenameSave.Substring(FilenameSave.LastIndexOf("\") + 1)
            ' Strips the last extension, so "C:\sig\AB_test(x)_CD.rtf" gives "AB_test(x)_CD", the
            ' name used in the examples below. A name without a dot makes LastIndexOf return -1
            ' and Substring throw. The outer handler then returns g unchanged, because no step has
            ' touched it yet; later failures return g with only part of the replacements done.
            fitem = fitem.Substring(0, fitem.LastIndexOf("."))

            ' Both named and numeric entities are decoded here, but the block at the end
            ' re-encodes only as named entities, so "&#228;" comes out as "&auml;".
            If myExtension = myFormat.rtf Then
                'manche Zeichen werden nicht erkannt, daher dürfen die Replacement-Texte
                'nicht in UTF16 sein
                g = g.Replace("&szlig;", "ß")
                g = g.Replace("&auml;", "ä")
                g = g.Replace("&Auml;", "Ä")
                g = g.Replace("&ouml;", "ö")
                g = g.Replace("&Ouml;", "Ö")
                g = g.Replace("&uuml;", "ü")
                g = g.Replace("&Uuml;", "Ü")
                g = g.Replace("&#223;", "ß")
                g = g.Replace("&#228;", "ä")
                g = g.Replace("&#196;", "Ä")
                g = g.Replace("&#246;", "ö")
                g = g.Replace("&#214;", "Ö")
                g = g.Replace("&#252;", "ü")
                g = g.Replace("&#220;", "Ü")

            End If

            Try
                ' With fewer than two characters in fitem this throws, and the placeholder is
                ' removed from g.
                Dim my2c As String = fitem.Substring(fitem.Length - 2, 2)
                ' The space-suffixed form is replaced first so the space after the placeholder is
                ' swallowed; the example yields "CD". The catch removes only the bare placeholder,
                ' so a following space stays.
                g = Replace(g, "@@r2cOfFile ", my2c)
                g = Replace(g, "@@r2cOfFile", my2c)
            Catch ex As Exception
                Log.Debug("ERROR r2c EX: " & ex.ToString)
                g = Replace(g, "@@r2cOfFile", "")
            End Try
            Try
                ' Takes the first two characters, "AB" in the example; a shorter name throws and
                ' the catch drops the placeholder.
                Dim l2c As String = fitem.Substring(0, 2)
                g = Replace(g, "@@l2cOfFile ", l2c)
                g = Replace(g, "@@l2cOfFile", l2c)
            Catch ex As Exception
                Log.Debug("ERROR l2c EX: " & ex.ToString)
                g = Replace(g, "@@l2cOfFile", "")
            End Try

            Dim xpSOfFile As String = fitem
            Dim xpCOfFile As String = fitem
            Dim xpEOfFile As String = fitem

            Try
                'Trennung bei erster Nennung von
                Dim mypos As Integer = xpSOfFile.IndexOf(mySettings.INI_SepStart)
                ' Takes the text before the first start separator: with "_" the example yields
                ' "AB". If the separator is missing, the placeholder is removed rather than left
                ' in the output. A Nothing separator makes IndexOf throw, and the catch handles
                ' that the same way.
                If mypos > -1 Then
                    xpSOfFile = xpSOfFile.Substring(0, mypos)
                    g = Replace(g, "@@xPsOfFile ", xpSOfFile)
                    g = Replace(g, "@@xPsOfFile", xpSOfFile)
                Else
                    g = Replace(g, "@@xPsOfFile", "")
                End If
            Catch ex As Exception
                Log.Debug("ERROR xPsOfFile EX: " & ex.ToString)
                g = Replace(g, "@@xPsOfFile", "")
            End Try
            Try
                'bis zweiten xal_replace start/form
                Dim mypos As Integer = xpCOfFile.IndexOf(mySettings.INI_SepMidS)
                If mypos > -1 Then
                    ' Skips one character at the separator position, then cuts at the first end
                    ' separator after it: with "(" and ")" the example yields "x". Both separators
                    ' must be found, otherwise the placeholder is removed.
                    xpCOfFile = xpCOfFile.Substring(mypos + 1)
                    Dim mypos2 As Integer = xpCOfFile.IndexOf(mySettings.INI_SepMidE)
                    If mypos2 > -1 Then
                        xpCOfFile = xpCOfFile.Substring(0, mypos2)
                        g = Replace(g, "@@xPcOfFile ", xpCOfFile)
                        g = Replace(g, "@@xPcOfFile", xpCOfFile)
                    Else
                        g = Replace(g, "@@xPcOfFile", "")
                    End If
                Else
                    g = Replace(g, "@@xPcOfFile", "")
                End If
            Catch ex As Exception
                Log.Debug("ERROR xPcOfFile EX: " & ex.ToString)
                g = Replace(g, "@@xPcOfFile", "")
            End Try
            Try
                'bis schließende Klammer
                Dim mypos As Integer = xpEOfFile.LastIndexOf(mySettings.INI_SepEnd)
                If mypos > -1 Then
                    xpEOfFile = xpEOfFile.Substring(mypos + 1)
                    g = Replace(g, "@@xPeOfFile ", xpEOfFile)
                    g = Replace(g, "@@xPeOfFile", xpEOfFile)
                Else
                    g = Replace(g, "@@xPeOfFile", "")
                End If
            Catch ex As Exception
                Log.Debug("ERROR xPeOfFile EX: " & ex.ToString)
                g = Replace(g, "@@xPeOfFile", "")
            End Try

            'all user RAC
            g = clsReplacements.ReplaceByRACfG(g, fitem, cUser, mySettings)

            g = clsReplacements.ReplaceFormatRac(g, fitem, myExtension, cUser, mySettings)

            'Fill Values der txtdatei-Endung
            If myExtension = myFormat.txt Then
                ' Repeats until no "@@Fill(" is left, so each ReplaceFillVarInTXT call must remove
                ' at least one occurrence or the loop never ends. InStr is 1-based and returns 0
                ' when nothing is found.
                While InStr(g, "@@Fill(") > 0
                    g = clsReplacements.ReplaceFillVarInTXT(g)
                End While
            End If

            'evtl mit ## aufgefüllte Leerstellen entfernen
            g = Replace(g, "@@empty ", "")
            g = Replace(g, "@@empty", "")
            ' "##empty" is handed to ReplaceByType with the format rather than removed directly,
            ' unlike the "@@empty" forms just above.
            g = clsReplacements.ReplaceByType(myExtension, g, "##empty")

            If myExtension = myFormat.rtf Then
                '... und wieder zurück... 
                'wegen anderer enconding muss im Template "UTF8" eingestellt sein, 
                'daher sind die auszugebenden Sonderzeichen nicht mehr ok!
                g = g.Replace("ß", "&szlig;")
                ' Any of these characters brought in by a replacement value is encoded too, since
                ' the text no longer tells them apart from decoded ones.
                g = g.Replace("ä", "&auml;")
                g = g.Replace("Ä", "&Auml;")
                g = g.Replace("ö", "&ouml;")
                g = g.Replace("Ö", "&Ouml;")
                g = g.Replace("ü", "&uuml;")
                g = g.Replace("Ü", "&Uuml;")
                'Vorfilter __ entfernen
                If fitem.StartsWith("__") Then
                End If
            End If

        Catch ex As Exception
            Log.Debug("Error EditFile: " & FilenameSave & " " & ex.Message)
        End Try

        Return g
    End Function

    ''' <summary>
    ''' Looks for an appointment whose From equals StartDate or one of the Ddiff-1 days before it,
    ''' comparing full date and time. On a hit, the date moves to the first working day after that
    ''' appointment's end day, and the search repeats from there, chaining back-to-back absences. It
    ''' stops when a pass finds no hit or after 50 passes. With Ddiff of zero or less, StartDate is
    ''' returned at once.
    ''' </summary>
    Private Function CheckReturnDate(Appointments As List(Of UserPropertiesInfo), StartDate As Date, Ddiff As Integer, str_usr As String) As Date
        Dim returnDate As Date = StartDate
        Dim cnt As Integer = 0
        Do
            cnt += 1
            Dim exec As Integer = 0
            Dim PrevDate = StartDate
            For i = 0 To Appointments.Count - 1
                For j = 0 To (Ddiff - 1)
                    ' Example: StartDate the 10th at 00:00 with Ddiff 3 tests From against the
                    ' 10th, 9th and 8th at 00:00. Exit For leaves only the day loop, so every
                    ' appointment is still checked and the last match in list order sets
                    ' returnDate.
                    If Appointments(i).From = PrevDate.AddDays(-j) Then
                        exec += 1
                        'wohl kein Ganztagstermin
                        Dim mDate As Date
                        ' An end earlier than the start falls back to the start. The time is then
                        ' dropped and one working day added, so an appointment from the 9th 00:00
                        ' to the 12th 17:00 yields the working day after the 12th.
                        If Appointments(i).To < Appointments(i).From Then
                            mDate = Appointments(i).From
                        Else
                            mDate = Appointments(i).To
                        End If

                        mDate = DateSerial(mDate.Year, mDate.Month, mDate.Day)
                        returnDate = AddWorkingDays(mDate, 1)
                        Exit For
                    End If
                Next
            Next
            ' The 50-pass cap ends chains that keep matching; the last computed date is returned.
            If cnt = 50 Then
                Log.Debug("CheckReturnDate: Exit Loop")
                Return returnDate
            End If

            'see if new date is really return date
            If exec = 0 Then
                Return returnDate
            Else
                StartDate = returnDate
            End If
        Loop

    End Function

    ''' <summary>
    ''' Extends an absence end date. PrevDate is the next working day after StartDate, and an
    ''' appointment starting on any day after StartDate up to PrevDate continues the absence. Its
    ''' end becomes the new date and the search repeats. Unlike CheckReturnDate, the result is the
    ''' appointment end itself, time included, not the following working day.
    ''' </summary>
    Private Function CheckUntilDate(Appointments As List(Of UserPropertiesInfo), StartDate As Date, str_usr As String) As Date
        Dim returnDate As Date = StartDate
        Dim cnt As Integer = 0

        Do
            cnt += 1
            Dim exec As Integer = 0
            Dim PrevDate = AddWorkingDays(StartDate, 1)
            ' DateDiff counts day boundaries. If AddWorkingDays lands three days later, Ddiff is 3
            ' and From is tested against that day and the two before it, which never reaches
            ' StartDate itself.
            Dim Ddiff As Integer = DateDiff(DateInterval.Day, StartDate, PrevDate)
            For i = 0 To Appointments.Count - 1
                For j = 0 To (Ddiff - 1)
                    If Appointments(i).From = PrevDate.AddDays(-j) Then
                        exec += 1
                        Dim mDate As Date
                        If Appointments(i).To < Appointments(i).From Then
                            mDate = Appointments(i).From
                        Else
                            mDate = Appointments(i).To
                        End If

                        returnDate = mDate

                        Exit For
                    End If
                Next
            Next

            ' Same 50-pass cap as CheckReturnDate, returning the last end found.
            If cnt = 50 Then
                Log.Debug("CheckUntilDate: Exit Loop")
                Return returnDate
            End If

            'see if new date is really return date
            If exec = 0 Then
                Return returnDate
            Else
                StartDate = returnDate
            End If
        Loop

    End Function

    ''' <summary>
    ''' Acts only when forwarding is enabled. It reads the alternate recipient through
    ''' GetUserDataMSG, blocking on .Result, and copies its name, contact fields, title, office and
    ''' the 14 xData slots into the user's alt fields. A failed lookup surfaces as an exception from
    ''' .Result. With no data the alt fields are blanked, and with forwarding disabled the user is
    ''' returned as it came.
    ''' </summary>
    Private Function SetValuesForForwarding(user As OofUser, info As ForwardInfo, selectValues As String, sExtensions As String) As OofUser

        If info.Enabled Then
            Dim altUserData As OofUser = GetUserDataMSG(info.AltRecipient, selectValues, sExtensions, True).Result

            If altUserData IsNot Nothing Then

                user.AltRecipient = altUserData.OurDisplayName
                user.AltRecipientmail = altUserData.Mail
                user.AltRecipienttelephoneNumber = altUserData.TelephoneNumber
                user.AltRecipientMobile = altUserData.mobile
                user.AltRecipientfacsimileTelephoneNumber = altUserData.FacsimileTelephoneNumber
                user.AltRecipienthomePhone = altUserData.homePhone
                user.altgivenName = altUserData.givenName
                user.altsn = altUserData.sn
                user.altTitle = altUserData.title
                user.altDisplayname = altUserData.DisplayName
                user.altPhysicalDeliveryOfficeName = altUserData.PhysicalDeliveryOfficeName

                ' xData is used with indexes 1 to 14 here and in BlankValuesForForwarding, so both
                ' loops and both field lists must stay in step.
                For i As Integer = 1 To 14
                    user.xData(i) = CType(altUserData, OofUser).xData(i)
                Next
            Else
                Log.Debug("AltUser is nothing: " & info.AltRecipient & " - Set values to Blank")
                user = BlankValuesForForwarding(user)
            End If

        Else
            'nothing to do, forward not enabled
        End If

        Return user
    End Function

    ''' <summary>
    ''' Clears exactly the alt fields and xData slots that SetValuesForForwarding fills, so text
    ''' built from them comes out empty rather than keeping earlier values.
    ''' </summary>
    Private Function BlankValuesForForwarding(ByVal user As OofUser) As OofUser
        user.AltRecipient = String.Empty
        user.AltRecipientmail = String.Empty
        user.AltRecipienttelephoneNumber = String.Empty
        user.AltRecipientMobile = String.Empty
        user.AltRecipientfacsimileTelephoneNumber = String.Empty
        user.AltRecipienthomePhone = String.Empty
        user.altgivenName = String.Empty
        user.altsn = String.Empty
        user.altTitle = String.Empty
        user.altDisplayname = String.Empty
        user.altPhysicalDeliveryOfficeName = String.Empty
        For i As Integer = 1 To 14
            user.xData(i) = String.Empty
        Next

        Return user
    End Function

    Public Function HandleWLB(info As UserPropertiesInfo, ByVal cSettings As Settings) As Boolean
        Return False
    End Function

    Public Function ReleaseWLB(ByVal cSettings As Settings) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Comparison for sorting appointments by From ascending, for example with List.Sort. Equal
    ''' start times return 0, and List.Sort keeps no fixed order between such entries.
    ''' </summary>
    Function CompareUserPropInfo(x As UserPropertiesInfo, y As UserPropertiesInfo) As Integer
        If x.From = y.From Then
            Return 0
        ElseIf x.From < y.From Then
            Return -1
        Else
            Return 1
        End If
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' ProcessUser adds to this list without creating it, so a caller must assign a list first.
    ''' </summary>
    Public Property ErrorMessages As Generic.List(Of String)
        Get
            Return _errorMessages
        End Get
        Set(value As Generic.List(Of String))
            _errorMessages = value
        End Set
    End Property
    Public Property InfoMessages As Generic.List(Of String)
        Get
            Return _infoMessages
        End Get
        Set(value As Generic.List(Of String))
            _infoMessages = value
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Fetches the user with the given $select list plus the extension attributes, then the group
    ''' memberships by user id. It converts the result through CIUser to OofUser and maps the
    ''' automatic-reply settings onto it. The select list must include mailboxSettings, because
    ''' MailboxSettings and AutomaticRepliesSetting are used without null checks.
    ''' </summary>
    Public Async Function GetUserDataMSG(sSelectedUserMail As String, selectValues As String, sExtensions As String, bReturnUtcTime As Boolean) As Task(Of OofUser)

        selectValues &= "," & sExtensions

        Dim graphUser As Microsoft.Graph.User = Await _mssService.Users(sSelectedUserMail).Request().Select(selectValues).GetAsync()

        Dim userData As OofUser
        If graphUser IsNot Nothing Then
            graphUser.MemberOf = Await _mssService.Users(graphUser.Id).MemberOf.Request().GetAsync()
        End If

        Dim cUser As CIUser = CIMSGraphUserHelper.FetchMSGraphUserUser(graphUser)
        Log.Info("FetchCIUserUser: " & sSelectedUserMail)

        userData = OOFUserHelper.FetchCIUserUserToOoFUser(cUser)
        Dim ms = graphUser.MailboxSettings
        userData.Timezone = ms.TimeZone

        Dim oofSettings As Microsoft.Graph.AutomaticRepliesSetting = ms.AutomaticRepliesSetting
        ' AlwaysEnabled maps to Enabled and Scheduled to Scheduled; Disabled and any other status
        ' map to Disabled.
        Select Case oofSettings.Status
            Case Microsoft.Graph.AutomaticRepliesStatus.AlwaysEnabled
                userData.OofSettings.State = Independentsoft.Exchange.OutOfOfficeState.Enabled
            Case Microsoft.Graph.AutomaticRepliesStatus.Scheduled
                userData.OofSettings.State = Independentsoft.Exchange.OutOfOfficeState.Scheduled
            Case Microsoft.Graph.AutomaticRepliesStatus.Disabled
                userData.OofSettings.State = Independentsoft.Exchange.OutOfOfficeState.Disabled
            Case Else '"None"
                userData.OofSettings.State = Independentsoft.Exchange.OutOfOfficeState.Disabled
        End Select
        ' The audience is always set to All, whatever Graph reports.
        userData.OofSettings.ExternalAudience = Independentsoft.Exchange.ExternalAudience.All
        ' Despite the variable names, the Graph external message goes to ExternalReply and the
        ' internal one to InternalReply. A null or empty message becomes an empty body.
        Dim internalMessage As String = oofSettings.ExternalReplyMessage
        If String.IsNullOrEmpty(internalMessage) Then
            internalMessage = String.Empty
        End If
        userData.OofSettings.ExternalReply = New Independentsoft.Exchange.ReplyBody(internalMessage)
        Dim ExtMessage As String = oofSettings.InternalReplyMessage
        If String.IsNullOrEmpty(ExtMessage) Then
            ExtMessage = String.Empty
        End If
        userData.OofSettings.InternalReply = New Independentsoft.Exchange.ReplyBody(ExtMessage)

        Dim DateTimeTimeZone As Microsoft.Graph.DateTimeTimeZone = oofSettings.ScheduledStartDateTime
        If DateTimeTimeZone IsNot Nothing Then
            Dim timeZone = DateTimeTimeZone.TimeZone
            If userData.OofSettings.Duration Is Nothing Then
                userData.OofSettings.Duration = New Independentsoft.Exchange.TimeDuration
            End If
            Try
                ' The Graph value is a date-time string converted implicitly to Date. With
                ' bReturnUtcTime False, a time of unspecified kind in another zone is converted
                ' from the schedule's zone to the mailbox's zone by system time zone IDs. Any
                ' failure sets the start to the current local time.
                Dim tmpStart As Date = DateTimeTimeZone.DateTime
                If bReturnUtcTime = False AndAlso userData.Timezone <> timeZone AndAlso tmpStart.Kind = DateTimeKind.Unspecified Then
                    tmpStart = TimeZoneInfo.ConvertTimeBySystemTimeZoneId(tmpStart, timeZone, userData.Timezone)
                End If
                userData.OofSettings.Duration.StartTime = tmpStart
            Catch ex As Exception
                userData.OofSettings.Duration.StartTime = Now
            End Try
        End If

        DateTimeTimeZone = oofSettings.ScheduledEndDateTime
        If DateTimeTimeZone IsNot Nothing Then
            Dim timeZone = DateTimeTimeZone.TimeZone
            If userData.OofSettings.Duration Is Nothing Then
                userData.OofSettings.Duration = New Independentsoft.Exchange.TimeDuration
            End If

            ' Same conversion as the start, but without a handler, so an unparsable value or
            ' unknown zone makes the method throw.
            Dim tmpEnd As Date = DateTimeTimeZone.DateTime
            If bReturnUtcTime = False AndAlso userData.Timezone <> timeZone AndAlso tmpEnd.Kind = DateTimeKind.Unspecified Then
                tmpEnd = TimeZoneInfo.ConvertTimeBySystemTimeZoneId(tmpEnd, timeZone, userData.Timezone)
            End If
            userData.OofSettings.Duration.EndTime = tmpEnd

        End If

        Return userData
    End Function

    ''' <summary>
    ''' This is an Async Sub, so callers cannot await it; bUserProcessComplete, set at the end after
    ''' both success and a caught exception, marks this user as finished. User data is re-read with
    ''' bReturnUtcTime True, so schedule times keep the zone Graph returned.
    ''' </summary>
    Private Async Sub ProcessUser(selectValues As String, sExtensions As String, user As OofUser, mySettingsOof As clsTorriLorSettings, AzureAppointments As List(Of UserPropertiesInfo), ProcessId As String, userIdServiceMailbox As String, CustomerSettings As Settings)
        Dim sub_id As String = String.Empty

        Try
            user = Await GetUserDataMSG(user.Mail, selectValues, sExtensions, True)

            If user Is Nothing Then
                Dim msg As String = String.Format("Failed to process user (ProcessUser1) {0}: {1}", user.OurDisplayName, "Can't Get user in any way")
                LogMe(NLog.LogLevel.Info, msg)
                Service_Appointments_Move(userIdServiceMailbox, AzureAppointments)
                Me.ErrorMessages.Add("Appointments moved for: " & user.Login)
            Else
                LogMe(NLog.LogLevel.Info, String.Format("--> User {0}. Out-of-Office: {1}. Processed: {2}", user.OurDisplayName, user.OofSettings.State, Usersprocessed))
                SetOOFState = True

                Dim toggleOOF As Boolean = ResetOOFState

                ' The toggle comes from ResetOOFState, but on Azure it is forced on during the
                ' hour after local midnight, when Now.Hour is 0.
                If gSettings.IsAzure Then
                    If Now.Hour >= 0 Then
                        If Now.Hour < 1 Then
                            toggleOOF = True
                        End If
                    End If
                End If

                If SetOOFState Then HandleOoFState(userIdServiceMailbox, user, mySettingsOof, AzureAppointments, CustomerSettings, toggleOOF, selectValues, sExtensions)

                If user.OofSettings.State <> Independentsoft.Exchange.OutOfOfficeState.Disabled Then
                    ' Enabled and scheduled users are recorded once per mail address.
                    If UsersOutOfOffice.Contains(user.Mail) = False Then
                        LogMe(NLog.LogLevel.Debug, String.Format("SaveToCUSList..."))
                        UsersOutOfOffice.Add(user.Mail)
                    Else
                        LogMe(NLog.LogLevel.Trace, String.Format("User Already in SaveToList..."))
                    End If
                End If

                ' Forwarding is reset only for users whose automatic replies are off and only when
                ' SetOnly is not set. Inside, an empty AltRecipient or an active ignore period
                ' from CheckforIgnore leaves forwarding alone. Errors here are logged and kept
                ' from the outer handler, so the user does not land in UsersErrorList.
                If user.OofSettings.State = Independentsoft.Exchange.OutOfOfficeState.Disabled AndAlso CustomerSettings.SetOnly = False Then
                    Try
                        Dim bIsInIgnorePeriod As Boolean = CheckforIgnore(user, CustomerSettings.GroupInfoList)
                        If Not String.IsNullOrEmpty(user.AltRecipient) AndAlso bIsInIgnorePeriod = False Then
                            ResetForwardInfo(user)
                        Else
                            Log.Debug(String.Format("Forwarding reset. IgnnoreWhileLocked"))
                        End If

                    Catch ex As Exception
                        Log.Error("ERROR setback: " & ex.ToString)
                    End Try
                Else
                    Log.Debug(String.Format("Forwarding reset. Info only is set"))
                End If
            End If

        Catch ex As Exception
            Dim sError As String = String.Format("Failed to process user (ProcessUser) {0}: {1}", user.OurDisplayName, ex.ToString())
            LogMe(NLog.LogLevel.Error, sError)
            Dim bReset As Boolean = True
            ' The branch rests on the exception text. When it contains one of these two mailbox
            ' messages, the appointments are moved to the service mailbox and noted in
            ' ErrorMessages instead of listing the user. Any other failure adds the user to
            ' UsersErrorList.
            If sError.Contains("Mailbox does not exist.") OrElse sError.Contains("The SMTP address has no mailbox associated with it") Then
                bReset = False
                Service_Appointments_Move(userIdServiceMailbox, AzureAppointments)
                Me.ErrorMessages.Add("Appointments moved (while Exception) for: " & user.Mail)
            End If

            If bReset Then
                UsersErrorList.Add(user)
            End If

        End Try

        bUserProcessComplete = True

    End Sub


End Class
