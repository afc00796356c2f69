Imports galnetix.clsHTMToRTF
Imports galnetix.ClsOOFDefaultVariables

Imports System.DirectoryServices
Imports System.Web.Http
Imports galnetix.Classes.ClsGraphApi
Imports galnetix.Classes.ClsGraphApi.Sections
Imports galnetix.Classes.ClsGraphApi.Groups

Imports NLog
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports galnetix.Classes

Partial Public Class clsReplacements


    ''' <summary>
    ''' Applies configured text replacements to a generated signature body g. Each rule is filtered
    ''' by output format (htm, rtf or txt), by user or group, and by a wildcard pattern matched
    ''' against the save-as name. Each rule is a semicolon-separated entry: field 0 is the name
    ''' pattern, 1 the format, 2 the find text, 3 the replacement, and 4 the target, which is either
    ''' "$user=..." or a group name. ReplaceFormatRbc and ReplaceFormatRac run identical logic over
    ''' two different rule lists. Group targets are checked by FoundUserInGroup, and each
    ''' replacement goes through ReplaceWithLineBreak, which turns "[linebreak]" into a
    ''' format-specific break.
    ''' </summary>
    Public Shared Function ReplaceFormatRbc(g As String, SaveAsNameBlank As String, myExtension As myFormat, cUser As OofUser, mySettings As clsCISignSettings) As String
        ' With no settings there are no rules, so the body comes back unchanged.
        If mySettings Is Nothing Then
            If Debugmode Then
                Log.Debug("ReplaceByMemberOrOU Settings are nothing!", EventLogEntryType.Error)
            End If
            Return g
        End If

        ' Rules run in list order and each one works on text already changed by earlier rules, so
        ' the order of entries can change the result.
        For i = 0 To mySettings.INI_5_DefFormatRBC.Count - 1
            If mySettings.INI_5_DefFormatRBC(i) Is Nothing Then
                Continue For
            End If

            ' An entry needs at least five fields because xx(1) to xx(4) are indexed directly; for
            ' example "*_en;htm;Tel.;Phone;*" splits into five parts.
            Dim xx = mySettings.INI_5_DefFormatRBC(i).Split(";"c)
            Dim pruef As Boolean = False

            ' Any format other than htm or rtf is matched against rules marked "txt".
            Select Case myExtension
                Case myFormat.htm
                    If xx(1).ToLower = "htm" Then
                        pruef = True
                    End If
                Case myFormat.rtf
                    If xx(1).ToLower = "rtf" Then
                        pruef = True
                    End If
                Case Else
                    If xx(1).ToLower = "txt" Then
                        pruef = True
                    End If
            End Select
            If pruef = False Then
                Continue For
            End If
            Dim Anzuwenden As Boolean = False
            ' A "$user=" target compares the rest of the field with sAMAccountName ignoring case,
            ' so "$user=JDoe" matches the account "jdoe"; any other value is treated as a group,
            ' where "*" matches everyone.
            If xx(4).ToLower.StartsWith("$user=") Then
                Dim Usertest = xx(4).Substring(6)
                If Debugmode Then
                    Log.Debug("ReplaceByRbCfG User compare with: " & Usertest.ToLower)
                End If
                If cUser.sAMAccountName.ToLower = Usertest.ToLower Then
                    If Debugmode Then
                        Log.Debug("ReplaceByRbCfG User match: " & Usertest & " --- " & cUser.sAMAccountName.ToLower)
                    End If
                    Anzuwenden = True
                End If
            ElseIf FoundUserInGroup(xx(4), cUser, mySettings) = True Then
                Anzuwenden = True
            End If

            If Anzuwenden = False Then
                Continue For
            End If

            ' Variables in the name pattern are resolved for this user before matching.
            xx(0) = ReplaceTxTVariable(xx(0), cUser, mySettings)
            ' These escapes let find and replace text contain semicolons, which would otherwise
            ' split the entry; "a[semicolon]b" becomes "a;b".
            xx(2) = xx(2).Replace("[semicolon]", ";").Replace("[semikolon]", ";").Replace("[space]", " ")
            xx(3) = xx(3).Replace("[semicolon]", ";").Replace("[semikolon]", ";").Replace("[space]", " ")

            ' Asterisks choose the test: "*x*" means contains, "*x" ends with, "x*" starts with;
            ' every asterisk is stripped before comparing, and all tests ignore case. Example:
            ' pattern "*_en" against "Sign_EN" tests EndsWith("_en") and matches.
            If xx(0).StartsWith("*") And xx(0).EndsWith("*") Then
                'find in middle; case-insensitive
                Dim r = SaveAsNameBlank.ToLower.IndexOf(xx(0).ToLower.Replace("*", ""))
                If r > -1 Then g = ReplaceWithLineBreak(g, xx(2), xx(3), myExtension)
            ElseIf xx(0).StartsWith("*") Then
                'find in end
                If SaveAsNameBlank.ToLower.EndsWith(xx(0).ToLower.Replace("*", "")) Then
                    g = ReplaceWithLineBreak(g, xx(2), xx(3), myExtension)
                End If
            ElseIf xx(0).EndsWith("*") Then
                If SaveAsNameBlank.ToLower.StartsWith(xx(0).ToLower.Replace("*", "")) Then
                    g = ReplaceWithLineBreak(g, xx(2), xx(3), myExtension)
                End If
            Else
                ' A pattern with no asterisk is still a suffix test, not an exact match, so "en"
                ' matches "Sign_EN".
                If SaveAsNameBlank.ToLower.EndsWith(xx(0).ToLower) Then
                    g = ReplaceWithLineBreak(g, xx(2), xx(3), myExtension)
                End If
            End If
        Next

        Return g
    End Function

    ''' <summary>
    ''' A replacement of "[linebreak]" (any case) is routed to the overload that inserts a
    ''' format-specific line break; anything else is a plain case-sensitive String.Replace.
    ''' </summary>
    Private Shared Function ReplaceWithLineBreak(g As String, sfind As String, sreplace As String, myExtension As myFormat) As String
        If sreplace.ToLower = "[linebreak]" Then
            Return ReplaceWithLineBreak(g, sfind, True, myExtension)
        Else
            Return g.Replace(sfind, sreplace)
        End If
    End Function

    ''' <summary>
    ''' Line breaks are written in the target format's syntax: "&lt;br&gt;" for htm, "\line" for
    ''' rtf, and Environment.NewLine for everything else.
    ''' </summary>
    Private Shared Function ReplaceWithLineBreak(g As String, sfind As String, InsertLineBreak As Boolean, myExtension As myFormat) As String
        Select Case myExtension
            Case myFormat.htm
                Return g.Replace(sfind, "<br>")
            Case myFormat.rtf
                Return g.Replace(sfind, "\line")
            Case Else
                Return g.Replace(sfind, Environment.NewLine)
        End Select

    End Function

    ''' <summary>
    ''' Uses the same field layout, filtering and wildcard matching as ReplaceFormatRbc but reads
    ''' its rules from INI_5_DefFormatRAC, so a change to the matching rules has to be made in both
    ''' methods to keep them consistent.
    ''' </summary>
    Public Shared Function ReplaceFormatRac(g As String, SaveAsNameBlank As String, myExtension As myFormat, cUser As OofUser, mySettings As clsCISignSettings) As String
        If mySettings Is Nothing Then
            If Debugmode Then
                Log.Debug("ReplaceByMemberOrOU Settings are nothing!", EventLogEntryType.Error)
            End If
            Return g
        End If

        For i = 0 To mySettings.INI_5_DefFormatRAC.Count - 1
            If mySettings.INI_5_DefFormatRAC(i) Is Nothing Then
                Continue For
            End If

            Dim xx = mySettings.INI_5_DefFormatRAC(i).Split(";"c)
            Dim pruef As Boolean = False

            Select Case myExtension
                Case myFormat.htm
                    If xx(1).ToLower = "htm" Then
                        pruef = True
                    End If
                Case myFormat.rtf
                    If xx(1).ToLower = "rtf" Then
                        pruef = True
                    End If
                Case Else
                    If xx(1).ToLower = "txt" Then
                        pruef = True
                    End If
            End Select
            If pruef = False Then
                Continue For
            End If
            Dim Anzuwenden As Boolean = False
            ' Same user check as in ReplaceFormatRbc: the text after "$user=" is compared with the
            ' account name ignoring case.
            If xx(4).ToLower.StartsWith("$user=") Then
                Dim Usertest = xx(4).Substring(6)
                If Debugmode Then
                    Log.Debug("ReplaceByRbCfG User compare with: " & Usertest.ToLower)
                End If
                If cUser.sAMAccountName.ToLower = Usertest.ToLower Then
                    If Debugmode Then
                        Log.Debug("ReplaceByRbCfG User match: " & Usertest & " --- " & cUser.sAMAccountName.ToLower)
                    End If
                    Anzuwenden = True
                End If
            ElseIf FoundUserInGroup(xx(4), cUser, mySettings) = True Then
                Anzuwenden = True
            End If

            If Anzuwenden = False Then
                Continue For
            End If

            xx(0) = ReplaceTxTVariable(xx(0), cUser, mySettings)
            xx(2) = xx(2).Replace("[semicolon]", ";").Replace("[semikolon]", ";").Replace("[space]", " ")
            xx(3) = xx(3).Replace("[semicolon]", ";").Replace("[semikolon]", ";").Replace("[space]", " ")

            ' Same wildcard cases as above: both ends starred is a contains test, a leading star
            ' is a suffix test, a trailing star is a prefix test, and no star is a suffix test.
            If xx(0).StartsWith("*") And xx(0).EndsWith("*") Then
                'find in middle; case-insensitive
                Dim r = SaveAsNameBlank.ToLower.IndexOf(xx(0).ToLower.Replace("*", ""))
                If r > -1 Then g = ReplaceWithLineBreak(g, xx(2), xx(3), myExtension)
            ElseIf xx(0).StartsWith("*") Then
                'find in end
                If SaveAsNameBlank.ToLower.EndsWith(xx(0).ToLower.Replace("*", "")) Then
                    g = ReplaceWithLineBreak(g, xx(2), xx(3), myExtension)
                End If
            ElseIf xx(0).EndsWith("*") Then
                If SaveAsNameBlank.ToLower.StartsWith(xx(0).ToLower.Replace("*", "")) Then
                    g = ReplaceWithLineBreak(g, xx(2), xx(3), myExtension)
                End If
            Else
                If SaveAsNameBlank.ToLower.EndsWith(xx(0).ToLower) Then
                    g = ReplaceWithLineBreak(g, xx(2), xx(3), myExtension)
                End If
            End If
        Next

        Return g
    End Function

    ''' <summary>
    ''' Looks in Member of if user cUser is member of SearchGroup
    ''' </summary>
    Public Shared Function FoundUserInGroup(SearchGroup As String, cUser As OofUser, mySettings As clsCISignSettings) As Boolean
        ' Without settings no group can match, so a group-targeted rule is skipped.
        If mySettings Is Nothing Then
            If Debugmode Then
                Log.Debug("ReplaceByMemberOrOU Settings are nothing!")
            End If
            Return False
        End If
        Dim AnwendenGroup As Boolean = False
        Dim defOU = SearchGroup

        If Debugmode Then
            Log.Debug("Search Usergroup " & defOU)
        End If

        Try
            ' "*" matches every user before any group list is read.
            If defOU = "*" Then
                If Debugmode Then
                    Log.Debug("* for Group. Is also TRUE: " & SearchGroup)
                End If
                Return True
            Else
                Dim SupperGroupNames As System.Collections.Generic.List(Of String) = cUser.MemberOf
                ' When INI_AddxData2x1ToMemberOf is set, the second semicolon field of xData(2),
                ' lowercased, is added as an extra group name to the list taken from MemberOf.
                Dim sdata As String = cUser.xData(2)
                If mySettings.INI_AddxData2x1ToMemberOf Then
                    Dim xd = sdata.Split(";"c)
                    ' ReDim Preserve to index 2 guarantees that xd(1) exists. "a" becomes {"a",
                    ' "", ""} and adds nothing, while "a;Sales" adds "sales".
                    ReDim Preserve xd(2)
                    For i = 0 To xd.Length - 1
                        If xd(i) Is Nothing Then
                            xd(i) = String.Empty
                        End If
                    Next

                    If String.IsNullOrEmpty(xd(1)) = False Then SupperGroupNames.Add(xd(1).ToLower)
                End If

                For nr = 0 To SupperGroupNames.Count - 1
                    Dim cnn = String.Empty
                    Dim tailstring = String.Empty
                    ' Entries starting with "cn=" are treated as distinguished names and searched
                    ' as "cn=" & group & "," when they contain a comma. For "CN=Sales,OU=Groups",
                    ' the search "cn=Sales," is found, while "CN=SalesTeam,..." is not matched
                    ' thanks to the comma.
                    If SupperGroupNames(nr).ToLower.StartsWith("cn=") Then
                        cnn = "cn="
                        If SupperGroupNames(nr).ToLower.Contains(",") Then
                            tailstring = ","
                        End If
                    End If
                    Dim search = cnn & SearchGroup & tailstring
                    ' Plain names without "cn=" need exact equality ignoring case; substring
                    ' search is only used for distinguished names.
                    If String.IsNullOrEmpty(cnn) Then
                        ' no CN=
                        If SupperGroupNames(nr).ToLower = search.ToLower Then
                            AnwendenGroup = True
                            Exit For
                        Else
                            Continue For
                        End If
                    End If
                    If SupperGroupNames(nr).ToLower.IndexOf(search.ToLower) <> -1 Then
                        AnwendenGroup = True
                        Exit For
                    End If
                Next

            End If
        Catch ex As Exception
            ' Any exception is logged and not rethrown, so the method returns the flag as it
            ' stood, which is False unless a match was already found.
            Log.Error("FoundUserInGroup error: " & ex.ToString)
        End Try

        Return AnwendenGroup

    End Function


End Class
