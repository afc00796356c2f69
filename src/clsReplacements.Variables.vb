' Applies per-user rewrite rules from settings to the fields of an OofUser, and tests field values
' against search terms. ReplaceInVariable walks the rule list and splits each rule into field,
' search text, replacement and target. It checks the target against the user by account name or by
' group, then passes the rule to case-conversion, fill, regex or plain replacement helpers. Each
' helper returns the updated user, and that user is passed on to the next rule, so later rules see
' earlier changes. DidValueHaveSearchValue maps a field name to a user property and runs a
' presence, absence or substring test on it.
Partial Public Class clsReplacements
    ''' <summary>
    ''' Resolves VarName to one user property and tests it against VarValue. A name that matches no
    ''' Case leaves myVar empty, so "$hasnovalue" then returns True and "$hasvalue" returns False.
    ''' </summary>
    Private Shared Function DidValueHaveSearchValue(VarName As String, VarValue As String, cUser As OofUser) As Boolean
        Dim myVar As String = String.Empty
        Select Case VarName
            Case "givenName" : myVar = cUser.givenName
            Case "firstchargivenName" : myVar = cUser.firstchargivenname
            Case "initials" : myVar = cUser.initials
            Case "middleName" : myVar = cUser.middleName
            Case "division" : myVar = cUser.division
            Case "sn" : myVar = cUser.sn
            Case "displayName" : myVar = cUser.DisplayName
            Case "description" : myVar = cUser.Description
            Case "PhysicalDeliveryOfficeName" : myVar = cUser.PhysicalDeliveryOfficeName
            Case "telephoneNumber" : myVar = cUser.TelephoneNumber
            Case "otherTelephone" : myVar = cUser.otherTelephone
            Case "mail" : myVar = cUser.Mail
            Case "mailNickname" : myVar = cUser.MailNickName
            Case "wWWHomepage" : myVar = cUser.wWWHomepage
            Case "url" : myVar = cUser.url
            Case "streetAdress" : myVar = cUser.streetAdress
            Case "postOfficeBox" : myVar = cUser.postOfficeBox
            Case "l" : myVar = cUser.l
            Case "st" : myVar = cUser.st
            Case "postalCode" : myVar = cUser.postalCode
            Case "c" : myVar = cUser.C
            Case "CO" : myVar = cUser.CO
            Case "UserPrincipalName" : myVar = cUser.UserPrincipalName
            Case "sAMAccountName" : myVar = cUser.sAMAccountName
            Case "logonWorkstations" : myVar = cUser.logonWorkstations
            Case "profilePath" : myVar = cUser.profilePath
            Case "scriptPath" : myVar = cUser.scriptPath
            Case "homeDirectory" : myVar = cUser.homeDirectory
            Case "homeDrive" : myVar = cUser.homeDrive
            Case "homePhone" : myVar = cUser.homePhone
            Case "otherHomePhone" : myVar = cUser.otherHomePhone
            Case "pager" : myVar = cUser.pager
            Case "otherPager" : myVar = cUser.otherPager
            Case "mobile" : myVar = cUser.mobile
            Case "otherMobile" : myVar = cUser.otherMobile
            Case "facsimileTelephoneNumber" : myVar = cUser.FacsimileTelephoneNumber
            Case "otherFacsimileTelephoneNumber" : myVar = cUser.otherFacsimileTelephoneNumber
            Case "ipPhone" : myVar = cUser.ipPhone
            Case "otherIpPhone" : myVar = cUser.otherIpPhone
            Case "info" : myVar = cUser.info
            Case "title" : myVar = cUser.title
            Case "preferredLanguage" : myVar = cUser.preferredLanguage
            Case "department" : myVar = cUser.department
            Case "departmentNumber" : myVar = cUser.departmentNumber
            Case "destinationIndicator" : myVar = cUser.destinationIndicator
            Case "msExchHomeServerName" : myVar = cUser.msExchHomeServerName
            Case "company" : myVar = cUser.company
            Case "manager" : myVar = cUser.manager
            Case "cn" : myVar = cUser.cn
            Case "distinguishedName" : myVar = cUser.DistinguishedName
            Case "employeeType" : myVar = cUser.employeeType
            Case "msExchAssistantName" : myVar = cUser.msExchAssistantName
            Case "personalTitle" : myVar = cUser.personalTitle
            Case "extensionName" : myVar = cUser.extensionName
            ' The info names are zero-based (info00 to info09 read InfoArr 0 to 9). The xData
            ' names map their number straight to the index, so xData index 0 has no name here.
            Case "info00" : myVar = cUser.InfoArr(0)
            Case "info01" : myVar = cUser.InfoArr(1)
            Case "info02" : myVar = cUser.InfoArr(2)
            Case "info03" : myVar = cUser.InfoArr(3)
            Case "info04" : myVar = cUser.InfoArr(4)
            Case "info05" : myVar = cUser.InfoArr(5)
            Case "info06" : myVar = cUser.InfoArr(6)
            Case "info07" : myVar = cUser.InfoArr(7)
            Case "info08" : myVar = cUser.InfoArr(8)
            Case "info09" : myVar = cUser.InfoArr(9)
            Case "xData1" : myVar = cUser.xData(1)
            Case "xData2" : myVar = cUser.xData(2)
            Case "xData3" : myVar = cUser.xData(3)
            Case "xData4" : myVar = cUser.xData(4)
            Case "xData5" : myVar = cUser.xData(5)
            Case "xData6" : myVar = cUser.xData(6)
            Case "xData7" : myVar = cUser.xData(7)
            Case "xData8" : myVar = cUser.xData(8)
            Case "xData9" : myVar = cUser.xData(9)
            Case "xData10" : myVar = cUser.xData(10)
            Case "xData11" : myVar = cUser.xData(11)
            Case "xData12" : myVar = cUser.xData(12)
            Case "xData13" : myVar = cUser.xData(13)
            Case "xData14" : myVar = cUser.xData(14)
            Case "xData15" : myVar = cUser.xData(15)
        End Select
        ' The special tokens are matched case-insensitively. A value of only spaces counts as
        ' empty: myVar "   " with "$hasvalue" trims to length 0 and returns False.
        If VarValue.ToLower = "$hasvalue" Then
            If myVar.Trim.Length > 0 Then
                Return True
            Else
                Return False
            End If
        ElseIf VarValue.ToLower = "$hasnovalue" Then
            If myVar.Trim.Length = 0 Then
                Return True
            Else
                Return False
            End If
        Else
            ' Any other VarValue is a case-insensitive substring test. For example, department
            ' "Sales EMEA" with VarValue "emea" returns True.
            If myVar.ToLower.Contains(VarValue.ToLower) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Each settings entry is a semicolon-separated rule of the form
    ''' field;search;replacement;target. Rules run in list order on the same user object. With no
    ''' settings, the user is returned unchanged.
    ''' </summary>
    Public Shared Function ReplaceInVariable(cUser As OofUser, mySettings As clsCISignSettings) As OofUser
        If mySettings Is Nothing Then Return cUser
        For i = 0 To mySettings.INI_5_DefReplaceInVariables.Count - 1
            If mySettings.INI_5_DefReplaceInVariables(i) IsNot Nothing Then
                ' "[space]" in the search or replacement part stands for a literal space, so rules
                ' can carry leading or trailing blanks.
                Dim Arr() As String = mySettings.INI_5_DefReplaceInVariables(i).Split(";"c)
                Dim myVar As String = Arr(0)
                Dim sFor As String = Arr(1).Replace("[space]", " ")
                Dim sTo As String = Arr(2).Replace("[space]", " ")
                ' An empty target becomes "*" before it is handed to FoundUserInGroup.
                If String.IsNullOrEmpty(Arr(3)) Then
                    Arr(3) = "*"
                End If
                Dim bDidCheckMatch As Boolean = False
                ' A target such as "$USER=jdoe" has its prefix matched case-insensitively. The
                ' text after the six-character prefix ("jdoe") is compared case-insensitively with
                ' sAMAccountName.
                If Arr(3).ToLower.StartsWith("$user=") Then
                    Dim compareName As String = Arr(3).Substring(6)
                    If Debugmode Then Log.Debug("ReplaceInVariable User compare with: " & compareName.ToLower, EventLogEntryType.Information)
                    If cUser.sAMAccountName.ToLower = compareName.ToLower Then
                        If Debugmode Then Log.Debug("ReplaceInVariable User match: " & compareName & " --- " & cUser.sAMAccountName.ToLower, EventLogEntryType.Information)
                        bDidCheckMatch = True
                    End If

                Else
                    If FoundUserInGroup(Arr(3), cUser, mySettings) Then bDidCheckMatch = True
                End If
                If bDidCheckMatch Then
                    ' The field name and search text are checked for emptiness before sFor is
                    ' expanded, so the expanded value is not checked again. The [tolower] and
                    ' [toupper] branches below do not read this flag.
                    Dim bNoError As Boolean = True
                    If String.IsNullOrEmpty(myVar) Then
                        bNoError = False
                    End If
                    If String.IsNullOrEmpty(sFor) Then
                        bNoError = False
                    End If

                    ' sFor is expanded with the user's variables first, so the command-token
                    ' comparisons below apply to the expanded text.
                    sFor = ReplaceTxTVariable(sFor, cUser, mySettings)

                    If sFor.ToLower = "[tolower]" Then
                        cUser = ReplaceValueToLower(myVar, cUser)
                    ElseIf sFor.ToLower = "[toupper]" Then
                        cUser = ReplaceValueToUpper(myVar, cUser)
                    Else
                        ' [fillvariable] expands the replacement with user variables and passes an
                        ' empty search string, so the whole field is filled. After this branch or
                        ' [firstchartoupper], execution still continues into the replacement step
                        ' below, with sFor holding the token text.
                        If sFor.ToLower = "[fillvariable]" Then
                            sTo = ReplaceTxTVariable(sTo, cUser, mySettings)
                            cUser = ReplaceValueInVariable(myVar, "", sTo, cUser)
                        ElseIf sFor.ToLower = "[firstchartoupper]" Then
                            ' A failure here is logged and the rule goes on to the replacement
                            ' step.
                            Try
                                cUser = ReplaceValueFirstCharToUpper(myVar, cUser)

                            Catch ex As Exception
                                Log.Error($"ERROR ReplaceValueFirstCharToUpper - {ex.Message}")
                            End Try
                        End If

                        ' An empty replacement marks the rule as faulty, so it is logged instead
                        ' of applied.
                        If String.IsNullOrEmpty(sTo) Then
                            bNoError = False
                        End If
                        If bNoError Then
                            ' The regex form is regex(pattern,replacement). For example,
                            ' "regex(^(\d+),+$1)" loses its first six characters and its final
                            ' character, giving "^(\d+),+$1". This splits at the last comma into
                            ' pattern "^(\d+)" and replacement "+$1". The pattern may contain
                            ' commas; the replacement may not.
                            If sTo.ToLower.StartsWith("regex(") Then
                                Try
                                    Dim Value As String = sTo.Substring(6)
                                    ' The last character is dropped whatever it is, on the
                                    ' assumption that it is the closing parenthesis.
                                    Value = Value.Substring(0, Value.Length - 1)
                                    Dim Optionen As String = String.Empty

                                    ' With no comma, this throws. The rule is then skipped, and
                                    ' the error is logged.
                                    Dim sSearch As String = Value.Substring(0, Value.LastIndexOf(","))
                                    Dim sReplace As String = Value.Substring(Value.LastIndexOf(",") + 1)

                                    If Debugmode Then Log.Debug($"ReplacebyRegexInVariable - myVar: {myVar} Pattern {sSearch} Replacement {sReplace}", EventLogEntryType.Information)
                                    cUser = ReplacebyRegexInVariable(myVar, sSearch, sReplace, cUser)
                                Catch ex As Exception
                                    Log.Error($"ERROR ReplacebyRegexInVariable - myVar: {myVar} sTo {sTo} - {ex.Message}")
                                End Try
                            Else
                                If Debugmode Then Log.Debug($"ReplaceInVariable - myVar: {myVar} sFor {sFor} sTo {sTo}", EventLogEntryType.Information)
                                ' Plain replacement of sFor with sTo in the named field.
                                cUser = ReplaceValueInVariable(myVar, sFor, sTo, cUser)
                            End If

                        Else
                            ' Reached when the field name, search text or replacement was empty.
                            ' The rule is logged and skipped.
                            Log.Error($"ERROR ReplaceInVariable - myVar: {myVar} sFor {sFor} sTo {sTo}")
                        End If

                    End If

                End If
            End If
        Next

        ' Returns the user with every matching rule applied in order.
        Return cUser
    End Function

End Class
