' Rewrites signature text by applying rule strings from a clsCISignSettings object. Each rule
' replaces an old text with a new one when a condition holds: the user's OU path, account name or
' group membership, the local host's IPv4 address or name, the signature name, empty variables, or
' a date. Each public method takes the text g, walks its own rule list in order so later rules see
' earlier output, and returns the result. Rules are semicolon-separated strings read by position.
' Group tests go to FoundUserInGroup, variable expansion to ReplaceTxTVariable, emptiness tests to
' isVarEmpty and date tests to GetDate, and all methods share the static logger and the Debugmode
' switch.
Imports galnetix.ciExchangeWebHelper
Imports System.IO
Imports System.Security.Cryptography
Imports Telerik.Web.UI.Editor.DialogControls
Imports System.Net
Imports System.Net.Mail
Imports galnetix.Graph
Partial Public Class clsReplacements

    ''' <summary>
    ''' Shared by all methods of the class, and only written to when Debugmode is set.
    ''' </summary>
    Shared Log As NLog.Logger = NLog.LogManager.GetLogger("clsReplacements")
    Private Shared FreeDemo As Boolean = False
    ''' <summary>
    ''' Gates every Log.Debug call in these methods; because it is a shared field initialised to
    ''' True, debug logging is on for every caller in the process.
    ''' </summary>
    Private Shared Debugmode As Boolean = True
    ''' <summary>
    ''' ReplaceByMemberOrOU in Signature Text
    ''' </summary>
    ''' <param name="g">Incoming String</param>
    ''' <param name="cUser">Active Directory User Object</param>
    ''' <returns>Modified Signature text</returns>
    Public Shared Function ReplaceByMemberOrOU(ByVal g As String, ByVal cUser As OofUser, ByVal mySettings As clsCISignSettings) As String
        ' Without settings there are no rules to apply, so the input is returned unchanged; each
        ' method below opens with this same guard and log text.
        If mySettings Is Nothing Then
            If Debugmode Then
                Log.Debug("ReplaceByMemberOrOU Settings are nothing!", EventLogEntryType.[Error])
            End If
            Return g
        End If
        ' Each entry is read as condition;old;matchText;elseText. Index 1 is read for every
        ' prefixed entry, and index 2 or 3 depending on the outcome, so an entry with too few
        ' semicolons makes the indexing throw. The prefix tests below ignore case and are tried in
        ' this order; an entry with none of the prefixes is taken as a group name.
        For I As Integer = 0 To mySettings.INI_3_DefReplaceByMemberOrOU.Count - 1
            If Not mySettings.INI_3_DefReplaceByMemberOrOU(I) Is Nothing Then
                ' $oub= compares only against the first OU component of the distinguished name,
                ' because the loop below leaves at the first ou= element whether it matches or
                ' not. For CN=Ann,OU=Sales,OU=Berlin,DC=corp the rule $oub=sales matches while
                ' $oub=berlin does not.
                If mySettings.INI_3_DefReplaceByMemberOrOU(I).ToLower.StartsWith("$oub=") Then
                    Dim _sData() As String
                    _sData = Split(mySettings.INI_3_DefReplaceByMemberOrOU(I), ";")
                    ' Lower-casing the search value here and each DN element below makes the
                    ' comparison case-insensitive.
                    _sData(0) = _sData(0).ToLower.Replace("$oub=", "")
                    Dim _ouSplit() As String = Split(cUser.DistinguishedName, ",")
                    Dim _oU As Boolean = False
                    For X As Integer = 0 To _ouSplit.Length - 1
                        If _ouSplit(X).ToLower.StartsWith("ou=") Then
                            If _ouSplit(X).ToLower.Replace("ou=", "") = _sData(0) Then
                                _oU = True
                                Exit For
                            Else
                                ' Leaving even when the first OU differs is what limits $oub= to
                                ' the nearest OU.
                                Exit For
                            End If
                        End If
                    Next
                    ' An empty old text disables the rule. On a match field 2 replaces it,
                    ' otherwise field 3; an empty replacement leaves g as it was, so these rules
                    ' cannot delete text by replacing it with nothing.
                    If Not String.IsNullOrEmpty(_sData(1)) Then
                        If _oU Then
                            If Not String.IsNullOrEmpty(_sData(2)) Then
                                g = g.Replace(_sData(1), _sData(2))
                            End If
                        Else
                            If Not String.IsNullOrEmpty(_sData(3)) Then
                                g = g.Replace(_sData(1), _sData(3))
                            End If
                        End If
                    End If
                ElseIf mySettings.INI_3_DefReplaceByMemberOrOU(I).ToLower.StartsWith("$ouc=") Then
                    Dim _sData() As String
                    _sData = Split(mySettings.INI_3_DefReplaceByMemberOrOU(I), ";")
                    _sData(0) = _sData(0).ToLower.Replace("$ouc=", "")
                    Dim _ouSplit() As String = Split(cUser.DistinguishedName, ",")
                    Dim _oU As Boolean = False
                    For X As Integer = 0 To _ouSplit.Length - 1
                        If _ouSplit(X).ToLower.StartsWith("ou=") Then
                            If _ouSplit(X).ToLower.Replace("ou=", "") = _sData(0) Then
                                _oU = True
                                Exit For
                            End If
                        End If
                    Next
                    If Not String.IsNullOrEmpty(_sData(1)) Then
                        If _oU Then
                            If Not String.IsNullOrEmpty(_sData(2)) Then
                                g = g.Replace(_sData(1), _sData(2))
                            End If
                        Else
                            If Not String.IsNullOrEmpty(_sData(3)) Then
                                g = g.Replace(_sData(1), _sData(3))
                            End If
                        End If
                    End If
                ElseIf mySettings.INI_3_DefReplaceByMemberOrOU(I).ToLower.StartsWith("$oue=") Then
                    Dim _sData() As String
                    _sData = Split(mySettings.INI_3_DefReplaceByMemberOrOU(I), ";")
                    ' Mid is 1-based, so starting at position 6 skips the five characters of the
                    ' $oue= prefix.
                    Dim _ouSearch As String = Mid(_sData(0).ToLower, 6)
                    ' Takes the DN from its first ,ou= onward, the +1 dropping the comma:
                    ' CN=Ann,OU=Sales,DC=corp,DC=local gives ou=sales,dc=corp,dc=local, which must
                    ' equal the search value exactly, e.g. $oue=ou=sales,dc=corp,dc=local. If the
                    ' DN holds no ,ou=, IndexOf returns -1 and Substring(0) yields the whole
                    ' lowercased DN.
                    Dim _ouEx As String = cUser.DistinguishedName.ToLower.Substring(cUser.DistinguishedName.ToLower.IndexOf(",ou=") + 1)
                    Dim _ouFound As Boolean = False
                    If Debugmode Then
                        Log.Debug("ReplaceByMemberOrOU OUe compare with: " & _ouEx.ToLower)
                    End If
                    If _ouEx.ToLower = _ouSearch.ToLower Then
                        If Debugmode Then
                            Log.Debug("ReplaceByMemberOrOU OUe match: " & _ouSearch & " --- " & _ouEx.ToLower)
                        End If
                        _ouFound = True
                    End If
                    If Not String.IsNullOrEmpty(_sData(1)) Then
                        If _ouFound Then
                            If Not String.IsNullOrEmpty(_sData(2)) Then
                                g = g.Replace(_sData(1), _sData(2))
                            End If
                        Else
                            If Not String.IsNullOrEmpty(_sData(3)) Then
                                g = g.Replace(_sData(1), _sData(3))
                            End If
                        End If
                    End If
                ElseIf mySettings.INI_3_DefReplaceByMemberOrOU(I).ToLower.StartsWith("$oux=") Then
                    Dim _sData() As String
                    _sData = Split(mySettings.INI_3_DefReplaceByMemberOrOU(I), ";")
                    Dim _ouSearch As String = Mid(_sData(0).ToLower, 6)
                    Dim _ouIn As String = cUser.DistinguishedName
                    Dim _ouFound As Boolean = False
                    If Debugmode Then
                        Log.Debug("ReplaceByMemberOrOU OUx inside: " & _ouIn.ToLower)
                    End If
                    If _ouIn.ToLower.Contains(_ouSearch.ToLower) Then
                        If Debugmode Then
                            Log.Debug("ReplaceByMemberOrOU OUx contains: " & _ouSearch & " --- " & _ouIn.ToLower)
                        End If
                        _ouFound = True
                    End If
                    If Not String.IsNullOrEmpty(_sData(1)) Then
                        If _ouFound Then
                            If Not String.IsNullOrEmpty(_sData(2)) Then
                                g = g.Replace(_sData(1), _sData(2))
                            End If
                        Else
                            If Not String.IsNullOrEmpty(_sData(3)) Then
                                g = g.Replace(_sData(1), _sData(3))
                            End If
                        End If
                    End If
                ElseIf mySettings.INI_3_DefReplaceByMemberOrOU(I).ToLower.StartsWith("$user=") Then
                    Dim _sData() As String
                    _sData = Split(mySettings.INI_3_DefReplaceByMemberOrOU(I), ";")
                    Dim _UserSearch As String = Mid(_sData(0).ToLower, 7)
                    Dim _UserFound As Boolean = False
                    If Debugmode Then
                        Log.Debug("ReplaceByMemberOrOU User compare with: " & _UserSearch.ToLower)
                    End If
                    If cUser.sAMAccountName.ToLower = _UserSearch.ToLower Then
                        If Debugmode Then
                            Log.Debug("ReplaceByMemberOrOU User match: " & _UserSearch & " --- " & cUser.sAMAccountName.ToLower)
                        End If
                        _UserFound = True
                    End If
                    If Not String.IsNullOrEmpty(_sData(1)) Then
                        If _UserFound Then
                            If Not String.IsNullOrEmpty(_sData(2)) Then
                                g = g.Replace(_sData(1), _sData(2))
                            End If
                        Else
                            If Not String.IsNullOrEmpty(_sData(3)) Then
                                g = g.Replace(_sData(1), _sData(3))
                            End If
                        End If
                    End If
                ElseIf mySettings.INI_3_DefReplaceByMemberOrOU(I).ToLower.StartsWith("$ip=") Then
                    Dim _sData() As String
                    _sData = Split(mySettings.INI_3_DefReplaceByMemberOrOU(I), ";")
                    Dim _ipSearch As String = Mid(_sData(0).ToLower, 5)
                    If Debugmode Then
                        Log.Debug("$ip= to find in ReplaceByMemberOrOU: " & _ipSearch)
                    End If
                    ' Resolves the local host name through DNS to get its address list; if
                    ' resolution fails, GetHostEntry throws and nothing in this method catches it.
                    Dim _H As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName)
                    Dim _ipFound As Boolean = False
                    For Each _ip As System.Net.IPAddress In _H.AddressList
                        ' IPv6 and other address families are skipped and only logged.
                        If _ip.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                            Dim _ipA As String = _ip.ToString
                            If Debugmode Then
                                Log.Debug("$ip check: " & _ip.ToString)
                            End If
                            If _ipSearch.StartsWith("*") And _ipSearch.EndsWith("*") Then
                                ' Replace strips every asterisk, including any in the middle of
                                ' the pattern, before the contains test.
                                If _ipA.ToLower.IndexOf(_ipSearch.ToLower.Replace("*", "")) > -1 Then
                                    _ipFound = True
                                    Exit For
                                End If
                            ElseIf _ipSearch.StartsWith("*") Then
                                If _ipA.ToLower.EndsWith(_ipSearch.ToLower.Replace("*", "")) Then
                                    _ipFound = True
                                    Exit For
                                End If
                            ElseIf _ipSearch.EndsWith("*") Then
                                If _ipA.ToLower.StartsWith(_ipSearch.ToLower.Replace("*", "")) Then
                                    _ipFound = True
                                    Exit For
                                End If
                            End If
                        Else
                            If Debugmode Then
                                Log.Debug(String.Format("ip {0} ignored ", _ip.ToString))
                            End If
                        End If
                    Next
                    If Not String.IsNullOrEmpty(_sData(1)) Then
                        If _ipFound Then
                            If Not String.IsNullOrEmpty(_sData(2)) Then
                                g = g.Replace(_sData(1), _sData(2))
                            End If
                        Else
                            If Not String.IsNullOrEmpty(_sData(3)) Then
                                g = g.Replace(_sData(1), _sData(3))
                            End If
                        End If
                    End If
                ElseIf mySettings.INI_3_DefReplaceByMemberOrOU(I).ToLower.StartsWith("$system=") Then
                    Dim _sData() As String
                    _sData = Split(mySettings.INI_3_DefReplaceByMemberOrOU(I), ";")
                    Dim _SystemSearch As String = Mid(_sData(0).ToLower, 9)
                    If Debugmode Then
                        Log.Debug("$system= to find in ReplaceByMemberOrOU: " & _SystemSearch)
                    End If
                    Dim _SystemA As String = Environment.MachineName.ToLower
                    Dim _SystemFound As Boolean = False
                    If Debugmode Then
                        Log.Debug("$system check: " & _SystemA)
                    End If
                    If _SystemSearch.StartsWith("*") And _SystemSearch.EndsWith("*") Then
                        If _SystemA.ToLower.IndexOf(_SystemSearch.ToLower.Replace("*", "")) > -1 Then
                            _SystemFound = True
                        End If
                    ElseIf _SystemSearch.StartsWith("*") Then
                        If _SystemA.ToLower.EndsWith(_SystemSearch.ToLower.Replace("*", "")) Then
                            _SystemFound = True
                        End If
                    ElseIf _SystemSearch.EndsWith("*") Then
                        If _SystemA.ToLower.StartsWith(_SystemSearch.ToLower.Replace("*", "")) Then
                            _SystemFound = True
                        End If
                    End If
                    If Not String.IsNullOrEmpty(_sData(1)) Then
                        If _SystemFound Then
                            If Not String.IsNullOrEmpty(_sData(2)) Then
                                g = g.Replace(_sData(1), _sData(2))
                            End If
                        Else
                            If Not String.IsNullOrEmpty(_sData(3)) Then
                                g = g.Replace(_sData(1), _sData(3))
                            End If
                        End If
                    End If
                ElseIf Not cUser.MemberOf Is Nothing Then
                    ' Empty entries are skipped here; the prefix branches never see them because
                    ' an empty string starts with none of the prefixes.
                    If Not String.IsNullOrEmpty(mySettings.INI_3_DefReplaceByMemberOrOU(I)) Then
                        Dim _sData() As String
                        _sData = Split(mySettings.INI_3_DefReplaceByMemberOrOU(I), ";")
                        If Not String.IsNullOrEmpty(_sData(1)) Then
                            ' Only field 0 is lowercased for the group lookup; the old and new
                            ' texts are used as written.
                            If FoundUserInGroup(_sData(0).ToLower, cUser, mySettings) Then
                                If Not String.IsNullOrEmpty(_sData(2)) Then
                                    g = g.Replace(_sData(1), _sData(2))
                                End If
                            Else
                                If Not String.IsNullOrEmpty(_sData(3)) Then
                                    g = g.Replace(_sData(1), _sData(3))
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Return g
    End Function

    ''' <summary>
    ''' Rules have the form names;old;new;targets, where names and targets are |-separated lists.
    ''' Every name pattern is tried with every target. For each pair whose target accepts the user
    ''' and whose pattern matches the signature name SaveAsNameBlank, old is replaced by new.
    ''' Targets are $user=, $buser= or $buser&lt;&gt; (testing the base user's account), or else a
    ''' group name. Unlike ReplaceByRACfG, old and new are not variable-expanded, and an empty new
    ''' text is allowed, so a rule can delete text.
    ''' </summary>
    Public Shared Function ReplaceByRbCfG(ByVal g As String, ByVal SaveAsNameBlank As String, ByVal cUser As OofUser, ByVal cBaseuser As CIUser, ByVal mySettings As clsCISignSettings) As String
        If mySettings Is Nothing Then
            If Debugmode Then
                Log.Debug("ReplaceByMemberOrOU Settings are nothing!", EventLogEntryType.[Error])
            End If
            Return g
        End If
        For I As Integer = 0 To mySettings.INI_3_DefRbcfG.Count - 1
            If Not mySettings.INI_3_DefRbcfG(I) Is Nothing Then
                ' Indices 0 to 3 are read, so every rule needs at least four semicolon-separated
                ' fields.
                Dim _ruleSplit() As String = mySettings.INI_3_DefRbcfG(I).Split(";")
                Dim _ruleVariables() As String = _ruleSplit(0).Split("|")

                ' An empty target list becomes *, which is then passed to FoundUserInGroup like
                ' any group name.
                If String.IsNullOrEmpty(_ruleSplit(3)) Then
                    _ruleSplit(3) = "*"
                End If
                Dim _rUsers() As String = _ruleSplit(3).Split("|")
                For k2 As Integer = 0 To _ruleVariables.Length - 1
                    For kx As Integer = 0 To _rUsers.Length - 1
                        Dim _foundUser As Boolean = False
                        ' _ruleSplit doubles as the working record: fields 0 and 3 are overwritten
                        ' with the current name pattern and target on each pass, which is why both
                        ' lists were split out beforehand.
                        _ruleSplit(0) = _ruleVariables(k2)
                        ' Decodes [semicolon], [semikolon] and [space] so the texts can hold the
                        ' field separator and spaces; this runs again on each pass over the
                        ' already decoded fields.
                        _ruleSplit(1) = _ruleSplit(1).Replace("[semicolon]", ";").Replace("[semikolon]", ";").Replace("[space]", " ")
                        _ruleSplit(2) = _ruleSplit(2).Replace("[semicolon]", ";").Replace("[semikolon]", ";").Replace("[space]", " ")
                        _ruleSplit(3) = _rUsers(kx)
                        If _ruleSplit(3).ToLower.StartsWith("$user=") Then
                            Dim _UserSearch As String = _ruleSplit(3).Substring(6)
                            If Debugmode Then
                                Log.Debug("ReplaceByRbCfG User compare with: " & _UserSearch.ToLower)
                            End If
                            If cUser.sAMAccountName.ToLower = _UserSearch.ToLower Then
                                If Debugmode Then
                                    Log.Debug("ReplaceByRbCfG User match: " & _UserSearch & " --- " & cUser.sAMAccountName.ToLower)
                                End If
                                _foundUser = True
                            End If
                        ElseIf _ruleSplit(3).ToLower.StartsWith("$buser=") Then
                            ' $buser= can only match when base-user processing and Active
                            ' Directory are both enabled and a base user was passed; otherwise
                            ' this target simply does not match.
                            If mySettings.INI_ProcessBaseUser Then
                                If mySettings.INI_UseActiveDirectory Then
                                    If Not (cBaseuser Is Nothing) Then
                                        ' The compare value is expanded with ReplaceTxTVariable
                                        ' against cUser, the current user, and then compared
                                        ' case-insensitively with the base user's sAMAccountName.
                                        Dim _UserSearch As String = ReplaceTxTVariable(_ruleSplit(3).Substring(7), cUser, mySettings)
                                        If Debugmode Then
                                            Log.Debug("ReplaceByRbCfG BaseUser compare with: " & _UserSearch.ToLower)
                                        End If
                                        If cBaseuser.sAMAccountName.ToLower = _UserSearch.ToLower Then
                                            If Debugmode Then
                                                Log.Debug("ReplaceByRbCfG User match: " & _UserSearch & " --- " & cUser.sAMAccountName.ToLower)
                                            End If
                                            _foundUser = True
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf _ruleSplit(3).ToLower.StartsWith("$buser<>") Then
                            ' $buser<> is the negation: under the same three conditions it matches
                            ' when the base user's account differs from the expanded value, and if
                            ' any condition fails it does not match either.
                            If mySettings.INI_ProcessBaseUser Then
                                If mySettings.INI_UseActiveDirectory Then
                                    If Not (cBaseuser Is Nothing) Then
                                        Dim _UserSearch As String = ReplaceTxTVariable(_ruleSplit(3).Substring(8), cUser, mySettings)
                                        If Debugmode Then
                                            Log.Debug("ReplaceByRbCfG BaseUser <> compare with: " & _UserSearch.ToLower)
                                        End If
                                        If Not cBaseuser.sAMAccountName.ToLower = _UserSearch.ToLower Then
                                            If Debugmode Then
                                                Log.Debug("ReplaceByRbCfG User <> match: " & _UserSearch & " --- " & cUser.sAMAccountName.ToLower)
                                            End If
                                            _foundUser = True
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' Any other target, including the * default, is handed to
                            ' FoundUserInGroup.
                            If FoundUserInGroup(_ruleSplit(3), cUser, mySettings) Then
                                _foundUser = True
                            End If
                        End If
                        If _foundUser Then
                            ' The name pattern is expanded for each matching pair and compared
                            ' with SaveAsNameBlank ignoring case. *x* means contains, *x means
                            ' ends with, x* means starts with, and a bare pattern also means ends
                            ' with rather than equality. For a signature named Berlin Sales the
                            ' patterns sales, *sal* and berlin* all match.
                            _ruleSplit(0) = ReplaceTxTVariable(_ruleSplit(0), cUser, mySettings)
                            If _ruleSplit(0).StartsWith("*") And _ruleSplit(0).EndsWith("*") Then
                                If SaveAsNameBlank.ToLower.IndexOf(_ruleSplit(0).ToLower.Replace("*", "")) > -1 Then
                                    If Not String.IsNullOrEmpty(_ruleSplit(1)) Then
                                        ' Several matching name/target pairs each repeat this
                                        ' call; after the first, a later call changes g again only
                                        ' if the new text still contains the old one.
                                        g = g.Replace(_ruleSplit(1), _ruleSplit(2))
                                    End If
                                End If
                            ElseIf _ruleSplit(0).StartsWith("*") Then
                                If SaveAsNameBlank.ToLower.EndsWith(_ruleSplit(0).ToLower.Replace("*", "")) Then
                                    If Not String.IsNullOrEmpty(_ruleSplit(1)) Then
                                        g = g.Replace(_ruleSplit(1), _ruleSplit(2))
                                    End If
                                End If
                            ElseIf _ruleSplit(0).EndsWith("*") Then
                                If SaveAsNameBlank.ToLower.StartsWith(_ruleSplit(0).ToLower.Replace("*", "")) Then
                                    If Not String.IsNullOrEmpty(_ruleSplit(1)) Then
                                        g = g.Replace(_ruleSplit(1), _ruleSplit(2))
                                    End If
                                End If
                            Else
                                If SaveAsNameBlank.ToLower.EndsWith(_ruleSplit(0).ToLower) Then
                                    If Not String.IsNullOrEmpty(_ruleSplit(1)) Then
                                        g = g.Replace(_ruleSplit(1), _ruleSplit(2))
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        Next
        Return g
    End Function
    ''' <summary>
    ''' replace by racfg option Replace a|b|c;OldText;NewText;*
    ''' </summary>
    ''' <param name="g">full signature</param>
    ''' <param name="SaveAsNameBlank">Signaturename</param>
    ''' <param name="cUser">Active Directory User</param>
    ''' <param name="mySettings">Full Settings of Version</param>
    ''' <returns>Modified Signature text</returns>
    Public Shared Function ReplaceByRACfG(ByVal g As String, ByVal SaveAsNameBlank As String, ByVal cUser As OofUser, ByVal mySettings As clsCISignSettings) As String
        If mySettings Is Nothing Then
            If Debugmode Then
                Log.Debug("ReplaceByMemberOrOU Settings are nothing!", EventLogEntryType.[Error])
            End If
            Return g
        End If
        ' Same layout as ReplaceByRbCfG, names;old;new;targets, with the same defaults and name
        ' matching. Here old and new also pass through ReplaceTxTVariable, and targets know only
        ' $user= besides group names, so a $buser target would reach FoundUserInGroup as a group
        ' name.
        For I As Integer = 0 To mySettings.INI_3_DefRacfG.Count - 1
            If Not mySettings.INI_3_DefRacfG(I) Is Nothing Then
                Dim _ruleSplit() As String = mySettings.INI_3_DefRacfG(I).Split(";")
                Dim _ruleVariables() As String = _ruleSplit(0).Split("|")

                If String.IsNullOrEmpty(_ruleSplit(3)) Then
                    _ruleSplit(3) = "*"
                End If
                Dim _rUsers() As String = _ruleSplit(3).Split("|")
                For k2 As Integer = 0 To _ruleVariables.Length - 1
                    For kx As Integer = 0 To _rUsers.Length - 1
                        Dim _foundUser As Boolean = False
                        _ruleSplit(0) = _ruleVariables(k2)
                        _ruleSplit(1) = _ruleSplit(1).Replace("[semicolon]", ";").Replace("[semikolon]", ";").Replace("[space]", " ")
                        _ruleSplit(2) = _ruleSplit(2).Replace("[semicolon]", ";").Replace("[semikolon]", ";").Replace("[space]", " ")
                        ' Variables in old and new are expanded for cUser, so a rule can target
                        ' user-specific text; this also runs on every pass over the already
                        ' expanded fields.
                        _ruleSplit(1) = ReplaceTxTVariable(_ruleSplit(1), cUser, mySettings)
                        _ruleSplit(2) = ReplaceTxTVariable(_ruleSplit(2), cUser, mySettings)
                        _ruleSplit(3) = _rUsers(kx)
                        If _ruleSplit(3).ToLower.StartsWith("$user=") Then
                            Dim _UserSearch As String = _ruleSplit(3).Substring(6)
                            If Debugmode Then
                                Log.Debug("ReplaceByRACfG User compare with: " & _UserSearch.ToLower)
                            End If
                            If cUser.sAMAccountName.ToLower = _UserSearch.ToLower Then
                                If Debugmode Then
                                    Log.Debug("ReplaceByRACfG User match: " & _UserSearch & " --- " & cUser.sAMAccountName.ToLower)
                                End If
                                _foundUser = True
                            End If
                        Else
                            If FoundUserInGroup(_ruleSplit(3), cUser, mySettings) Then
                                _foundUser = True
                            End If
                        End If
                        If _foundUser Then
                            _ruleSplit(0) = ReplaceTxTVariable(_ruleSplit(0), cUser, mySettings)
                            If _ruleSplit(0).StartsWith("*") And _ruleSplit(0).EndsWith("*") Then
                                If SaveAsNameBlank.ToLower.IndexOf(_ruleSplit(0).ToLower.Replace("*", "")) > -1 Then
                                    If Not String.IsNullOrEmpty(_ruleSplit(1)) Then
                                        g = g.Replace(_ruleSplit(1), _ruleSplit(2))
                                    End If
                                End If
                            ElseIf _ruleSplit(0).StartsWith("*") Then
                                If SaveAsNameBlank.ToLower.EndsWith(_ruleSplit(0).ToLower.Replace("*", "")) Then
                                    If Not String.IsNullOrEmpty(_ruleSplit(1)) Then
                                        g = g.Replace(_ruleSplit(1), _ruleSplit(2))
                                    End If
                                End If
                            ElseIf _ruleSplit(0).EndsWith("*") Then
                                If SaveAsNameBlank.ToLower.StartsWith(_ruleSplit(0).ToLower.Replace("*", "")) Then
                                    If Not String.IsNullOrEmpty(_ruleSplit(1)) Then
                                        g = g.Replace(_ruleSplit(1), _ruleSplit(2))
                                    End If
                                End If
                            Else
                                ' A bare pattern is an ends-with test, so a rule for sales also
                                ' fires for a signature named presales.
                                If SaveAsNameBlank.ToLower.EndsWith(_ruleSplit(0).ToLower) Then
                                    If Not String.IsNullOrEmpty(_ruleSplit(1)) Then
                                        g = g.Replace(_ruleSplit(1), _ruleSplit(2))
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        Next
        Return g
    End Function
    ''' <summary>
    ''' Replace by DeleteIfEmpty Options
    ''' </summary>
    ''' <param name="g">Email Signature Template</param>
    ''' <param name="cUser">Active Directory User</param>
    ''' <returns>Modified Signature text</returns>
    Public Shared Function DeleteIfEmpty(ByVal g As String, ByVal cUser As OofUser, ByVal mySettings As clsCISignSettings) As String
        If mySettings Is Nothing Then
            If Debugmode Then
                Log.Debug("ReplaceByMemberOrOU Settings are nothing!", EventLogEntryType.[Error])
            End If
            Return g
        End If
        ' Rules have the form var1;...;varN;old;new. The last two fields are the texts, and every
        ' field before them is tested with isVarEmpty for cUser. The replacement happens only when
        ' every tested field is empty, and the new text may be empty, which deletes old. For
        ' A;B;Old;New both A and B must be empty; a rule of only two fields tests nothing and
        ' never fires.
        For I As Integer = 0 To mySettings.INI_3_DefmyDeleteIfEmpty.Count - 1
            If Not mySettings.INI_3_DefmyDeleteIfEmpty(I) Is Nothing Then
                Dim _RuleData() As String = mySettings.INI_3_DefmyDeleteIfEmpty(I).Split(";")

                ' An empty first field switches the whole rule off, whatever the later fields
                ' hold.
                If Not String.IsNullOrEmpty(_RuleData(0)) Then
                    Dim _foundEmpty As Boolean = False
                    For X As Integer = 0 To _RuleData.Length - 3
                        Dim _Text As String = _RuleData(X)
                        _foundEmpty = isVarEmpty(_Text, cUser)
                        ' The first non-empty variable ends the loop with False, so one filled
                        ' field is enough to keep the old text.
                        If _foundEmpty = False Then
                            Exit For
                        End If
                    Next
                    If _foundEmpty Then
                        ' The texts are addressed from the end so the number of tested variables
                        ' can vary; their tokens are decoded only once a rule fires.
                        _RuleData(_RuleData.Length - 2) = _RuleData(_RuleData.Length - 2).Replace("[semicolon]", ";").Replace("[semikolon]", ";").Replace("[space]", " ")
                        _RuleData(_RuleData.Length - 1) = _RuleData(_RuleData.Length - 1).Replace("[semicolon]", ";").Replace("[semikolon]", ";").Replace("[space]", " ")
                        If Not String.IsNullOrEmpty(_RuleData(_RuleData.Length - 2)) Then
                            g = g.Replace(_RuleData(_RuleData.Length - 2), _RuleData(_RuleData.Length - 1))
                        End If
                    End If
                End If
            End If
        Next
        Return g
    End Function
    ''' <summary>
    ''' Replaces ReplaceByDate in Signature Text
    ''' </summary>
    ''' <param name="g">Incoming String</param>
    ''' <param name="cUser">Active Directory User</param>
    ''' <param name="sMySimulateOnDate">Optional only used in Simulation</param>
    ''' <returns>Modified Signature text</returns>
    Public Shared Function ReplaceByDate(ByVal g As String, ByVal sMySimulateOnDate As String, ByVal cUser As OofUser, ByVal mySettings As clsCISignSettings) As String
        If mySettings Is Nothing Then
            If Debugmode Then
                Log.Debug("ReplaceByMemberOrOU Settings are nothing!", EventLogEntryType.[Error])
            End If
            Return g
        End If
        ' Rules need at least eight fields: 4 is the old text, 5 the text used when GetDate
        ' accepts the date, 6 the text used otherwise, and 7 the target, either $user= or a group
        ' name. The whole field array is passed to GetDate, which decides from it whether the rule
        ' is active. Field 4 is replaced only if the chosen new text is non-empty, so these rules
        ' cannot delete text.
        For I As Integer = 0 To mySettings.INI_5_DefReplaceByDate.Count - 1
            If Not mySettings.INI_5_DefReplaceByDate(I) Is Nothing Then
                Dim _RuleData() As String = mySettings.INI_5_DefReplaceByDate(I).Split(";")
                Dim _FoundUser As Boolean = False
                ' An empty target becomes *, which FoundUserInGroup receives like a group name.
                If String.IsNullOrEmpty(_RuleData(7)) Then
                    _RuleData(7) = "*"
                End If
                If _RuleData(7).ToLower.StartsWith("$user=") Then
                    Dim _UserSearch As String = _RuleData(7).Substring(6)
                    If Debugmode Then
                        Log.Debug("ReplaceByDate User compare with: " & _UserSearch.ToLower)
                    End If
                    If cUser.sAMAccountName.ToLower = _UserSearch.ToLower Then
                        If Debugmode Then
                            Log.Debug("ReplaceByDate User match: " & _UserSearch & " --- " & cUser.sAMAccountName.ToLower)
                        End If
                        _FoundUser = True
                    End If
                Else
                    If FoundUserInGroup(_RuleData(7), cUser, mySettings) Then
                        _FoundUser = True
                    End If
                End If
                ' Users not accepted by the target get neither field 5 nor field 6.
                If _FoundUser Then
                    Dim _write As Boolean = False
                    ' A non-empty simulation date takes the place of today; CDate parses it with
                    ' the current culture and throws InvalidCastException when the string is not a
                    ' date.
                    If Not String.IsNullOrEmpty(sMySimulateOnDate) Then
                        If Debugmode Then
                            Log.Debug("ReplaceByDate: " & sMySimulateOnDate.ToString & " Value: " & mySettings.INI_5_DefReplaceByDate(I))
                        End If
                        _write = GetDate(CDate(sMySimulateOnDate), _RuleData)
                    Else
                        If Debugmode Then
                            Log.Debug("ReplaceByDate: " & Today.ToString & " Value: " & mySettings.INI_5_DefReplaceByDate(I))
                        End If
                        ' Today carries no time part, so GetDate sees the current date at
                        ' midnight.
                        _write = GetDate(Today, _RuleData)
                    End If
                    If _write = True Then
                        If Debugmode Then
                            Log.Debug("ReplaceByDate b Value Return: " & _write.ToString)
                        End If
                        ' An empty field 5 leaves g as it is even when the date is accepted; an
                        ' empty field 4 skips the replacement but still reaches the log line
                        ' below.
                        If Not String.IsNullOrEmpty(_RuleData(5)) Then

                            If Not String.IsNullOrEmpty(_RuleData(4)) Then
                                g = g.Replace(_RuleData(4), _RuleData(5))
                            End If
                            If Debugmode Then
                                Log.Debug("ReplaceByDate " & _RuleData(4) & " by " & _RuleData(5))
                            End If
                        Else
                            If Debugmode Then
                                Log.Debug("ReplaceByDate NOTHING replaced, because Value 5 is empty")
                            End If
                        End If
                    Else
                        If Debugmode Then
                            Log.Debug("ReplaceByDate b Value Return: " & _write.ToString)
                        End If
                        ' Mirrors the accepted case with field 6: empty means nothing is replaced,
                        ' and an empty field 4 skips only the replacement.
                        If Not String.IsNullOrEmpty(_RuleData(6)) Then
                            If Not String.IsNullOrEmpty(_RuleData(4)) Then
                                g = g.Replace(_RuleData(4), _RuleData(6))
                            End If
                            If Debugmode Then
                                Log.Debug("ReplaceByDate " & _RuleData(4) & " by " & _RuleData(6))
                            End If
                        Else
                            If Debugmode Then
                                Log.Debug("ReplaceByDate NOTHING replaced, because Value 6 is empty")
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Return g
    End Function

End Class
