' Turns Graph calendar events into UserPropertiesInfo records, builds Graph inbox forwarding
' rules, and fills placeholder variables in out-of-office message templates. EventToUserproperties
' reads pipe-separated fields from the event location and hands the body to HandleComment, which
' reads the marker blocks embedded in it. It then converts the record's times to UTC.
' ReplaceTextVariables takes one such record plus the list of appointments and writes the dates
' and forward state into the OofUser and the shared ModParam forward strings. It then passes the
' template to clsOoFReplacement as HTML or plain text. CreateMSGForwardRule builds a rule from the
' ModParam and gSettings flags, and MakeReplacementsBevoreConvert fills file-name placeholders
' before delegating to clsReplacements.
Imports Microsoft.Graph

Imports Microsoft
Imports Newtonsoft.Json
Imports System.Text.Json
Imports System.Text.RegularExpressions
Imports galnetix.modBase

Partial Public Class clsMSGOoFService

    ''' <summary>
    ''' Builds a record from one calendar event. The location carries fields separated by "|": index
    ''' 1 is the category, index 2 the notes and index 3 the time zone. Index 0 is not read, and the
    ''' account name comes from the subject instead. Each index is read in its own Try, so a short
    ''' or missing location leaves only the absent fields unset.
    ''' </summary>
    Private Function EventToUserproperties(xEvent As Microsoft.Graph.Event) As UserPropertiesInfo

        Dim strSubject As String = xEvent.Subject
        Dim UserProperty As New UserPropertiesInfo

        Dim sep() As String = Nothing

        ' An event whose location exists but has an empty display name yields Nothing, and callers
        ' must expect that.
        If xEvent.Location IsNot Nothing AndAlso String.IsNullOrEmpty(xEvent.Location.DisplayName) Then
            Return Nothing
        End If

        ' If Location is Nothing, Split throws and the exception is only logged. sep then stays
        ' Nothing, so the three reads below each throw and are silently skipped.
        Try
            sep = xEvent.Location.DisplayName.Split("|")
        Catch ex As Exception
            Log.Debug("Error: Service_Appointments_Get_ForNow LOCATION is Nothing:" & xEvent.Subject)
        End Try

        Try
            UserProperty.CategoryID = sep(1)
        Catch ex As Exception
        End Try

        Try
            UserProperty.Notes = sep(2)
        Catch ex As Exception
        End Try

        ' An empty third field falls back to the same default zone used below. That fallback is
        ' applied again after HandleComment in case the field was missing entirely.
        Try
            UserProperty.UserTimezone = sep(3)
            If String.IsNullOrEmpty(UserProperty.UserTimezone) Then
                UserProperty.UserTimezone = "W. Europe Standard Time"
            End If
        Catch ex As Exception
        End Try

        ' HandleComment must run before the UTC conversion, because it is what fills Switchfrom,
        ' WLBStart and WLBDeliver as local wall-clock times in the user's zone.
        UserProperty = HandleComment(xEvent, UserProperty)

        Dim strTimezone As String = UserProperty.UserTimezone
        If String.IsNullOrEmpty(strTimezone) Then
            strTimezone = "W. Europe Standard Time"
        End If

        ' FindSystemTimeZoneById throws for an ID unknown to the machine, and nothing here catches
        ' that, so a bad third location field aborts the whole method.
        Dim appointmentTimeZone As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(strTimezone)

        UserProperty.Switchfrom = TimeZoneInfo.ConvertTimeToUtc(UserProperty.Switchfrom, appointmentTimeZone)
        UserProperty.WLBStart = TimeZoneInfo.ConvertTimeToUtc(UserProperty.WLBStart, appointmentTimeZone)
        UserProperty.WLBDeliver = TimeZoneInfo.ConvertTimeToUtc(UserProperty.WLBDeliver, appointmentTimeZone)
        UserProperty.SAMAccountName = xEvent.Subject

        ' Graph returns the start as a text date-time plus a zone name. Unless that zone is
        ' already the UTC ID, the text is converted to a Date and shifted from the named zone to
        ' UTC, so From and To always end up in UTC.
        If xEvent.Start.TimeZone <> TimeZoneInfo.Utc.Id Then
            UserProperty.From = xEvent.Start.DateTime
            Dim StartTimeZone As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(xEvent.Start.TimeZone)
            UserProperty.From = TimeZoneInfo.ConvertTimeToUtc(UserProperty.From, StartTimeZone)
        Else
            UserProperty.From = xEvent.Start.DateTime
        End If

        If xEvent.[End].TimeZone <> TimeZoneInfo.Utc.Id Then
            UserProperty.[To] = xEvent.[End].DateTime
            Dim EndTimeZone As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(xEvent.End.TimeZone)
            UserProperty.[To] = TimeZoneInfo.ConvertTimeToUtc(UserProperty.[To], EndTimeZone)
        Else
            UserProperty.[To] = xEvent.[End].DateTime
        End If

        ' For all-day events the end is pushed one day later.
        If xEvent.IsAllDay Then
            UserProperty.To = UserProperty.To.AddDays(1)
        End If
        UserProperty.ExchangeID = xEvent.Id

        ' Set after HandleComment on purpose, so the returned record is always marked not
        ' read-complete even when the body was parsed.
        UserProperty.IsReadComplete = False

        Return UserProperty

    End Function
    ''' <summary>
    ''' gets required information for the reservations list from the Comment field of the appointment
    ''' </summary>
    Private Function HandleComment(appointment As Microsoft.Graph.Event, app As UserPropertiesInfo) As UserPropertiesInfo

        ' An empty body skips all parsing and marks the record not read-complete. Any non-empty
        ' body marks it complete at the end, whether or not a marker was found.
        If Not String.IsNullOrEmpty(appointment.Body.Content) Then

            Dim start As Integer = appointment.Body.Content.IndexOf("{oofComment:}")
            Dim bodyend As Integer = -1
            Dim arrOofInfos() As String = Nothing
            If start > -1 Then
                bodyend = appointment.Body.Content.IndexOf("{oofCommentEnd}")
                If bodyend > -1 Then
                    ' 13 is the length of "{oofComment:}", so the substring starts right after the
                    ' opening marker and stops before the end marker. For the text
                    ' "{oofComment:}a|True|False|True|b{oofCommentEnd}" at position 0, the
                    ' substring is "a|True|False|True|b".
                    Dim nucrypted As String = appointment.Body.Content.Substring(start + 13, bodyend - start - 13)
                    arrOofInfos = nucrypted.Split("|")
                End If
            End If

            'service_OOF
            If arrOofInfos IsNot Nothing Then
                Dim userMail As String = arrOofInfos(0)
                ' Fields 1 to 3 must be texts that CBool accepts, such as "True" or "False". Any
                ' other text throws, and nothing here catches it.
                app.OutOfOffice = CBool(arrOofInfos(1))
                app.ForwardInfoOnly = CBool(arrOofInfos(2))
                app.ToMeToo = CBool(arrOofInfos(3))

                app.Forward = String.Empty
                ' Everything from index 4 on is joined back with "|", so a forward value that
                ' itself contains "|" survives the split. For example, the fields
                ' "m|True|False|True|x|y" give Forward "x|y".
                For idx As Integer = 4 To arrOofInfos.Length - 1
                    app.Forward += arrOofInfos(idx)
                    If idx < arrOofInfos.Length - 1 Then
                        app.Forward += "|"
                    End If
                Next
            End If

            '## old stuff here!!!
            Dim regex As Regex = New Regex("\{oofX:([^\}]\d*)\}([^{]+)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            ' Group 1 is the declared length, which is one character that is not "}" followed by
            ' digits. Group 2 is the payload up to the next "{". Only the first match in the body
            ' is used.
            Dim matchOofComment As Match = regex.Match(appointment.Body.Content)
            If matchOofComment.Success Then

                Dim len As Integer = Convert.ToInt32(matchOofComment.Groups(1).Value)
                ' Line feeds are widened to CR LF before the length check, so the declared length
                ' counts each line break as two characters.
                Dim crypted As String = matchOofComment.Groups(2).Value.Replace(vbLf, vbCrLf)

                ' A payload whose length differs from the declared number is only logged and left
                ' unparsed, and the fields from the other block are kept.
                If len = crypted.Length Then
                    Try
                        Dim arrOldInfos() As String = crypted.Split("|")

                        app.TFrom = arrOldInfos(0)
                        app.TTo = arrOldInfos(1)

                        Dim strStart As String = arrOldInfos(2)
                        ' Date fields are fixed-position "dd.MM.yyyy HH:mm" text: the day is at 0,
                        ' the month at 3, the year at 6, the hour at 11 and the minutes at 14. Any
                        ' shorter field throws into the Catch below, which rethrows.
                        app.Switchfrom = DateSerial(strStart.Substring(6, 4), strStart.Substring(3, 2), strStart.Substring(0, 2))
                        app.Switchfrom = app.Switchfrom.AddHours(CInt(strStart.Substring(11, 2)))
                        app.Switchfrom = app.Switchfrom.AddMinutes(CInt(strStart.Substring(14, 2)))

                        app.WLBActive = arrOldInfos(3)

                        Dim strWLBStart As String = arrOldInfos(4)
                        app.WLBStart = DateSerial(strWLBStart.Substring(6, 4), strWLBStart.Substring(3, 2), strWLBStart.Substring(0, 2))
                        app.WLBStart = app.WLBStart.AddHours(CInt(strWLBStart.Substring(11, 2)))
                        app.WLBStart = app.WLBStart.AddMinutes(CInt(strWLBStart.Substring(14, 2)))

                        Dim strWLBDeliver As String = arrOldInfos(5)
                        app.WLBDeliver = DateSerial(strWLBDeliver.Substring(6, 4), strWLBDeliver.Substring(3, 2), strWLBDeliver.Substring(0, 2))
                        app.WLBDeliver = app.WLBDeliver.AddHours(CInt(strWLBDeliver.Substring(11, 2)))
                        app.WLBDeliver = app.WLBDeliver.AddMinutes(CInt(strWLBDeliver.Substring(14, 2)))

                        app.Template = CType(arrOldInfos(6), String)
                        app.NoteXtnd = arrOldInfos(7)

                    Catch ex As Exception
                        Log.Error("xmlServiceGetXmlFromCryptedString (RegEx) - crypted string could not get uncrypted.")
                        ' The rethrown exception keeps only the message, so the original type and
                        ' stack are lost to callers.
                        Throw New System.Exception(ex.Message.ToString())
                    End Try
                Else
                    Log.Error("xmlServiceGetXmlFromCryptedString (RegEx) - Supposed length does not match length of crypted string. Seems like values have been changed.")
                End If

            Else
                Log.Error("xmlServiceGetXmlFromCryptedString (RegEx) - Search Pattern ""{oofItemStart:123}xxx{oofItemEnd}"" not found.")
            End If

            app.IsReadComplete = True

        Else
            app.IsReadComplete = False
        End If
        Return app
    End Function

    Public Function GetForwardInfo() As ForwardInfo

        Dim info As New ForwardInfo
        Log.Debug("GetForwardInfo: ForwardOverADOnly " & gSettings.GlobalSettings.ForwardOverADOnly)
        Return info

    End Function

    Private Function CompareMSGForwardRuleIsEqual(info As ForwardInfo, rule1 As Independentsoft.Exchange.Rule, rule2 As MessageRule) As Boolean
        Dim rc As Boolean = False

        Return rc

    End Function

    ''' <summary>
    ''' Builds one enabled rule at sequence 1. The action is chosen first, from the settings, and
    ''' then the conditions and exceptions are added, each from its own flag. Each condition or
    ''' exception block is wrapped separately, so a failure in one is logged and the rest are still
    ''' applied.
    ''' </summary>
    Private Function CreateMSGForwardRule(user As OofUser, info As ForwardInfo) As MessageRule
        Dim rule1 As New Microsoft.Graph.MessageRule

        rule1.DisplayName = "CI-Out-of-Office-Manager"
        rule1.Actions = New MessageRuleActions
        rule1.Sequence = 1

        ' Unless forwarding to a user is being removed, an empty target address is filled by
        ' looking up the AltRecipient account name. This writes the address back into the passed
        ' OofUser.
        If Not ModParam.DeleteForwardUser AndAlso String.IsNullOrEmpty(user.AltRecipientmail) Then
            user.AltRecipientmail = UserFromAnyWhere.Instance().GetUserBysAmAccountName(user.AltRecipient).Mail
        End If

        Dim Redirect As Boolean = ModParam.RedirectInsteadOfForward
        ' Forward-as-attachment wins over redirect and forward, and it is applied even when
        ' DeleteForwardUser is set. Without it and with DeleteForwardUser set, the rule keeps the
        ' empty action object created above.
        If gSettings.GlobalSettings.ForwardInRuleAsAttachent Then
            rule1.Actions = New MessageRuleActions() With {.ForwardAsAttachmentTo = New List(Of Recipient) From {
                New Recipient() With {
                    .EmailAddress = New EmailAddress With {.Name = user.AltRecipientmail, .Address = user.AltRecipientmail}
                    }
                }
            }
        Else
            If Not ModParam.DeleteForwardUser Then
                If Redirect Then
                    rule1.Actions = New MessageRuleActions() With {.RedirectTo = New List(Of Recipient) From {
                        New Recipient() With {
                            .EmailAddress = New EmailAddress With {.Name = user.AltRecipientmail, .Address = user.AltRecipientmail}
                            }
                        }
                    }
                Else
                    rule1.Actions = New MessageRuleActions() With {.ForwardTo = New List(Of Recipient) From {
                            New Recipient() With {
                                .EmailAddress = New EmailAddress With {.Name = user.AltRecipientmail, .Address = user.AltRecipientmail}
                                }
                            }
                        }
                End If
            End If
        End If


        ' When the message should not also be delivered to the mailbox, Delete is added on top of
        ' whichever forward action was chosen.
        If Not info.DeliverAndRedirect Then
            rule1.Actions.Delete = True
        End If

        If ModParam.SentToOrCcMe Then
            Try
                Log.Debug("SentToOrCcMe = TRUE")
                If rule1.Conditions Is Nothing Then
                    Log.Trace("SentToOrCcMe NEW")
                    rule1.Conditions = New Microsoft.Graph.MessageRulePredicates()
                End If
                rule1.Conditions.SentToOrCcMe = True
                Log.Trace("CONDITION SET SentToOrCcMe")
            Catch ex As Exception
                Log.Error("ERROR SentToOrCcMe: " & ex.Message)
            End Try
        End If

        ' Restricts the rule to mail addressed to the user's own address. It can be combined with
        ' SentToOrCcMe, since both set separate predicate fields on the same Conditions object.
        If ModParam.SentToMe Then
            Try
                Log.Debug("SentToMe = TRUE")
                If rule1.Conditions Is Nothing Then
                    Log.Trace("SentToMe NEW")
                    rule1.Conditions = New Microsoft.Graph.MessageRulePredicates()
                End If
                rule1.Conditions.SentToAddresses = New List(Of Recipient) From {
                    New Recipient() With {
                        .EmailAddress = New EmailAddress With {.Name = user.Mail, .Address = user.Mail}
                        }
                    }
                Log.Trace("CONDITION SET SentToMe")
            Catch ex As Exception
                Log.Error("ERROR SentToOrCcMe: " & ex.Message)
            End Try
        End If

        If user.OofSettings.Duration IsNot Nothing Then
            Try
                Log.Debug("DateRange")
                If rule1.Conditions Is Nothing Then
                    Log.Trace("DateRange NEW")
                    rule1.Conditions = New Microsoft.Graph.MessageRulePredicates()
                End If
                Dim rr As New Independentsoft.Exchange.RulePredicateDateRange
                rr.EndDate = user.OofSettings.Duration.EndTime
                Log.Trace("CONDITION SET DateRange")
            Catch ex As Exception
                Log.Error("ERROR DateRange: " & ex.Message)
            End Try
        End If

        ' Exceptions work the opposite way to conditions: mail marked private, mail that is a
        ' meeting request, or mail whose sender matches is never touched by the rule.
        If ModParam.IgnorePrivate Then
            Try
                Log.Debug("IgnorePrivate = TRUE")
                If rule1.Exceptions Is Nothing Then
                    Log.Trace("IgnorePrivate NEW")
                    rule1.Exceptions = New Microsoft.Graph.MessageRulePredicates()
                End If
                rule1.Exceptions.Sensitivity = Sensitivity.Private
                Log.Trace("CONDITION SET IgnorePrivate")
            Catch ex As Exception
                Log.Error("ERROR IgnorePrivate: " & ex.Message)
            End Try
        End If

        If ModParam.IgnoreMeetingRequest Then
            Try
                Log.Debug("IgnoreCalendarEntry = TRUE")
                If rule1.Exceptions Is Nothing Then
                    Log.Trace("IgnoreCalendarEntry NEW")
                    rule1.Exceptions = New Microsoft.Graph.MessageRulePredicates()
                End If
                rule1.Exceptions.IsMeetingRequest = True
                Log.Trace("CONDITION SET IgnoreCalendarEntry")
            Catch ex As Exception
                Log.Error("ERROR IgnoreCalendarEntry: " & ex.Message)
            End Try
        End If

        If Not String.IsNullOrEmpty(ModParam.ContainsSenderStrings) Then
            Try
                Log.Debug("ContainsSenderStrings")
                If rule1.Exceptions Is Nothing Then
                    Log.Trace("ContainsSenderStrings EXCEPTION NEW")
                    rule1.Exceptions = New Microsoft.Graph.MessageRulePredicates()
                End If
                ' The ";"-separated list is copied entry by entry without trimming, so "a;;b"
                ' yields three entries, including an empty one.
                Dim sendr() As String = ModParam.ContainsSenderStrings.Split(";")
                Dim lstSenderStrings As New List(Of String)
                For idx As Integer = 0 To sendr.Length - 1
                    lstSenderStrings.Add(sendr(idx))
                    Log.Trace("ContainsSenderStrings EXCEPTION ADDED: " & sendr(idx))
                Next
                rule1.Exceptions.SenderContains = lstSenderStrings
                Log.Trace("EXCEPTION SET ContainsSenderStrings")
            Catch ex As Exception
                Log.Error("ERROR ContainsSenderStrings: " & ex.Message)
            End Try
        End If

        rule1.IsEnabled = True

        Return rule1
    End Function


    ''' <summary>
    ''' replaces several variables in the content of a message with text values
    '''     ##from and ##to by date of leaving and return
    '''     ##at   if both date (from and to) are eqal
    ''' </summary>
    Public Function ReplaceTextVariables(user As OofUser, source As String, Appointments As List(Of UserPropertiesInfo), forwardInfo As ForwardInfo, AInfo As UserPropertiesInfo,
                              MessageIsForExternal As Boolean, cSettings As Settings, selectValues As String, sExtensions As String) As String

        ' Forward values on the user are set or blanked first, so the template substitution below
        ' always sees a consistent forward state.
        If forwardInfo.Enabled Then
            user = SetValuesForForwarding(user, forwardInfo, selectValues, sExtensions)
        Else
            user = BlankValuesForForwarding(user)
        End If

        user.oofFrom = AInfo.From.ToString
        user.oofTo = AInfo.To.ToString
        user.oofTimeFrom = AInfo.TFrom
        user.oofTimeTo = AInfo.TTo
        ' This overwrites the plain end date from two lines above. CheckUntilDate may move it
        ' based on the other appointments.
        user.oofTo = CheckUntilDate(Appointments, AInfo.To, user.Login).ToString
        user.personalInfo = AInfo.NoteXtnd

        Try
            ' When start and end convert to the same date-time, the pair collapses into the single
            ' "at" value and both range values are cleared. If either text cannot be converted,
            ' the same rule is applied by exact text comparison instead.
            If CType(user.oofFrom, Date) = CType(user.oofTo, Date) Then
                user.oofAt = user.oofTo
                user.oofFrom = ""
                user.oofTo = ""
            Else
                user.oofAt = ""
            End If
        Catch ex As Exception
            If user.oofFrom = user.oofTo Then
                user.oofAt = user.oofTo
                user.oofFrom = ""
                user.oofTo = ""
            Else
                user.oofAt = ""
            End If
        End Try

        ' These shared ModParam strings are read during substitution. They hold the standard
        ' forward text when forwarding is off or info-only, and are empty when real forwarding is
        ' active.
        If forwardInfo.Enabled Then
            ModParam.str_isMailForward = ""
            ModParam.str_isMailForwardOL = ""
            If forwardInfo.InfoOnly Then
                ModParam.str_isMailForward = ModParam.str_isMailForwardStandard
                ModParam.str_isMailForwardOL = ModParam.str_isMailForwardStandardOL
            Else
                ModParam.str_isMailForward = ""
                ModParam.str_isMailForwardOL = ""
            End If
        Else
            ModParam.str_isMailForward = ModParam.str_isMailForwardStandard
            ModParam.str_isMailForwardOL = ModParam.str_isMailForwardStandardOL
        End If

        ' The return date starts from the end date cut to midnight, moves one working day on, and
        ' is then adjusted by CheckReturnDate. leaveDays is the calendar-day gap between those two
        ' dates.
        Dim dateToday As Date = AInfo.To
        dateToday = DateSerial(dateToday.Year, dateToday.Month, dateToday.Day)
        Dim dateFirstDayBack As Date = AddWorkingDays(dateToday, 1)

        Dim leaveDays As Long = DateDiff(DateInterval.Day, dateToday, dateFirstDayBack, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

        dateFirstDayBack = CheckReturnDate(Appointments, dateFirstDayBack, leaveDays, user.Login)

        user.oofBack = dateFirstDayBack

        Dim Replacement As New clsOoFReplacement()

        ' Runs before the HTML check and before any substitution, so "##NoForwardRequired" is
        ' handled exactly like "##empty".
        source = source.Replace("##NoForwardRequired", "##empty")

        ' The template counts as HTML if its lowercase text contains "<body", "<div>", "<br />" or
        ' "<font>". A "<font" tag with attributes does not match the last test.
        Dim xIstHtml As Boolean = False
        If source.ToLower.IndexOf("<body") > -1 Then xIstHtml = True
        If Not xIstHtml AndAlso source.ToLower.IndexOf("<div>") > -1 Then xIstHtml = True
        If Not xIstHtml AndAlso source.ToLower.IndexOf("<br />") > -1 Then xIstHtml = True
        If Not xIstHtml AndAlso source.ToLower.IndexOf("<font>") > -1 Then xIstHtml = True

        ' Only the HTML path gets the extra file-name placeholder pass, using the fixed name
        ' "OOF-Template.htm".
        If xIstHtml Then
            Dim xBody As String = Replacement.ReplaceHTMVariable(user, source, MessageIsForExternal, cSettings)
            Dim FilenameSave = "OOF-Template.htm"
            xBody = MakeReplacementsAfterConvert(myFormat.htm, FilenameSave, xBody, user, CISignSettings)
            Return xBody
        Else
            Return Replacement.ReplaceTxTVariable(user, source, MessageIsForExternal, cSettings)
        End If
    End Function

    ''' <summary>
    ''' Fills placeholders derived from a template's file name and then hands the text through four
    ''' clsReplacements passes. Every placeholder is removed even when its value cannot be derived,
    ''' so no "@@" marker from this group survives.
    ''' </summary>
    Private Function MakeReplacementsBevoreConvert(myExtension As myFormat, ByVal FilenameSave As String, ByVal g As String, cUser As OofUser,
                                        mySettings As clsCISignSettings) As String
        Dim Filename_Ext As String
        ' Strips the folder and the last extension. For example, "dir\AB-x_CD.htm" becomes
        ' "AB-x_CD", and a name without "." is kept whole.
        Filename_Ext = FilenameSave.Substring(FilenameSave.LastIndexOf("\") + 1)
        If Filename_Ext.Contains(".") Then
            Filename_Ext = Filename_Ext.Substring(0, Filename_Ext.LastIndexOf("."))
        End If

        ' For HTML, German umlaut and sharp-s entities are turned into characters, in both named
        ' and numeric form, so the later passes see plain text.
        If myExtension = myFormat.htm Then
            g = g.Replace("&szlig;", "ß").Replace("&auml;", "ä").Replace("&Auml;", "Ä").Replace("&ouml;", "ö").Replace("&Ouml;", "Ö").Replace("&uuml;", "ü").Replace("&Uuml;", "Ü")
            g = g.Replace("&#223;", "ß").Replace("&#228;", "ä").Replace("&#196;", "Ä").Replace("&#246;", "ö").Replace("&#214;", "Ö").Replace("&#252;", "ü").Replace("&#220;", "Ü")
        End If

        '##first r2c
        Try
            ' If the name is shorter than 2 characters, the placeholder is removed, as l2c below
            ' removes its placeholder.
            Dim right2Chars As String = Filename_Ext.Substring(Filename_Ext.Length - 2, 2)
            ' The variant with a trailing space is replaced first so that the space is consumed
            ' along with the placeholder. The bare form then catches the rest. For "AB-x_CD" the
            ' value is "CD".
            g = Replace(g, "@@r2cOfFile ", right2Chars)
            g = Replace(g, "@@r2cOfFile", right2Chars)
        Catch ex As Exception
            Log.Debug("ERROR r2c EX: " & ex.ToString)
            g = Replace(g, "@@r2cOfFile", "")
        End Try
        '##first r2c

        '##first l2c
        Try
            ' For "AB-x_CD" the value is "AB". A name shorter than two characters throws, and the
            ' placeholder is then removed.
            Dim left2Chars As String = Filename_Ext.Substring(0, 2)
            g = Replace(g, "@@l2cOfFile ", left2Chars)
            g = Replace(g, "@@l2cOfFile", left2Chars)
        Catch ex As Exception
            Log.Debug("ERROR l2c EX: " & ex.ToString)
            g = Replace(g, "@@l2cOfFile", "")
        End Try
        '##first l2c

        '##first xPsOfFile xPcOfFile xPeOfFile
        Dim nix_begin As String
        Dim nix_center As String
        Dim nix_end As String
        nix_begin = Filename_Ext
        nix_center = Filename_Ext
        nix_end = Filename_Ext

        'Begin-Teil
        Try
            ' The start part is the text before the first INI_SepStart. If the separator is "-",
            ' "AB-x_CD" gives "AB".
            Dim xMoveBegin As Integer = nix_begin.IndexOf(mySettings.INI_SepStart)
            If xMoveBegin > -1 Then
                nix_begin = nix_begin.Substring(0, xMoveBegin)
                g = Replace(g, "@@xPsOfFile ", nix_begin)
                g = Replace(g, "@@xPsOfFile", nix_begin)
            Else
                g = Replace(g, "@@xPsOfFile", "")
            End If
        Catch ex As Exception
            Log.Debug("ERROR xPsOfFile EX: " & ex.ToString)
            g = Replace(g, "@@xPsOfFile", "")
        End Try

        'Center-Teil
        Try
            Dim xMoveCenter As Integer = nix_center.IndexOf(mySettings.INI_SepMidS)
            If xMoveCenter > -1 Then
                ' Skips exactly one character past the INI_SepMidS position and then cuts at the
                ' next INI_SepMidE. With "-" and "_" as separators, "AB-x_CD" gives "x". If either
                ' separator is missing, the placeholder is removed.
                nix_center = nix_center.Substring(xMoveCenter + 1)
                Dim xMoveCenter2 As Integer = nix_center.IndexOf(mySettings.INI_SepMidE)
                If xMoveCenter2 > -1 Then
                    nix_center = nix_center.Substring(0, xMoveCenter2)
                    g = Replace(g, "@@xPcOfFile ", nix_center)
                    g = Replace(g, "@@xPcOfFile", nix_center)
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

        'End-Teil
        Try
            ' Uses the last INI_SepEnd and keeps the text one character after it. With "_",
            ' "AB-x_CD" gives "CD".
            Dim xMoveEnd As Integer = nix_end.LastIndexOf(mySettings.INI_SepEnd)
            If xMoveEnd > -1 Then
                nix_end = nix_end.Substring(xMoveEnd + 1)
                g = Replace(g, "@@xPeOfFile ", nix_end)
                g = Replace(g, "@@xPeOfFile", nix_end)
            Else
                g = Replace(g, "@@xPeOfFile", "")
            End If
        Catch ex As Exception
            Log.Debug("ERROR xPeOfFile EX: " & ex.ToString)
            g = Replace(g, "@@xPeOfFile", "")
        End Try
        '##last xPsOfFile xPcOfFile xPeOfFile

        g = clsReplacements.ReplaceByRbCfG(g, Filename_Ext, cUser, Nothing, mySettings)

        ' The order matters: config-based values come first, then format-specific values and then
        ' empty-value removal, followed by member or OU values and finally dates. Each pass works
        ' on the output of the one before it.
        g = clsReplacements.ReplaceFormatRbc(g, Filename_Ext, CType(myExtension, clsReplacements.myFormat), cUser, mySettings)

        g = clsReplacements.DeleteIfEmpty(g, cUser, mySettings)

        g = clsReplacements.ReplaceByMemberOrOU(g, cUser, mySettings)

        g = clsReplacements.ReplaceByDate(g, "", cUser, mySettings)

        Return g

    End Function

End Class
