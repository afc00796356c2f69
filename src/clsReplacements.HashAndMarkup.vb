' Shared string routines edit signature templates and put users into groups from configured rules.
' ReplaceHashNumber finds "#1" or "#2" followed by a variable and deletes that marker together
' with the text in front of it. ReplaceFillVarInTXT pads a plain-text line with spaces up to a
' column. ReplaceByType sends a variable to the routine for the body's format; the HTML and RTF
' routines delete every line that contains the variable, along with one of its line breaks.
' AutoAddGroupAtRuntime adds groups to the user's MemberOf list. It adds a group only when the
' user's value matches a configured search value, or only when it does not.
Option Explicit On
Option Strict On
#Region " Imports "
Imports System.Drawing
Imports Independentsoft.Webdav.Exchange
#End Region
Partial Public Class clsReplacements

#Region "Module Variables"

#End Region

#Region "ReplaceHashNumber before param to get the right occurance"
  'Example: #1kd or #2kd
  Public Shared Function ReplaceHashNumber(ByVal str_Source As String, ByVal str_Var As String,
                                           ByVal mySettings As clsCISignSettings) As String

    Dim beginPos As Integer
    Try
      If String.IsNullOrEmpty(str_Source) Then
        If Debugmode Then Log.Debug("ReplaceHashNumberInHTM Exit while str_source is empty")
        Return str_Source
      End If

      If String.IsNullOrEmpty(str_Var) Then
        If Debugmode Then Log.Debug("ReplaceHashNumberInHTM Exit while str_var is empty")
        Return str_Source
      End If

      ' When the settings give a separator in INI_Replace2, that separator marks where the
      ' trimming stops, and the space counting below is not used.
      If (mySettings IsNot Nothing) AndAlso Not String.IsNullOrEmpty(mySettings.INI_Replace2) Then
        Return ReplaceHashNumberToSearchValue(str_Source, str_Var, mySettings)
      End If

      'someting like "#2kd"
      Try
        ' If the plain variable text is absent, neither "#1" nor "#2" plus the variable can be
        ' present, so the source comes back unchanged.
        If str_Source.IndexOf(str_Var, StringComparison.Ordinal) = -1 Then
          Return str_Source
        End If
      Catch ex As Exception
        If Debugmode Then Log.Debug("ReplaceHashNumberInHTM ex: " & ex.ToString() & Environment.NewLine & "<" & str_Source & "><" & str_Var & ">")
        Return str_Source
      End Try

      If Debugmode Then Log.Debug("ReplaceHashNumberInHTM Var found: " & str_Var)

      Dim strFirstpart As String = String.Empty
      Dim strSecondPart As String = String.Empty
      Dim nCount As Integer = 0
      ' Pass 1 handles "#1"+var and pass 2 handles "#2"+var, working on the result of pass 1. Only
      ' the first occurrence of each marker is removed.
      For I3 = 1 To 2 '2 tries
        nCount = 0
        beginPos = 0

        Dim cSerchSTR As String = "#" & I3.ToString() & str_Var

        Dim newPos As Integer = str_Source.IndexOf(cSerchSTR, StringComparison.Ordinal)

        If newPos > -1 Then
          strFirstpart = str_Source.Substring(0, newPos)
          strSecondPart = str_Source.Substring(newPos)

          ' Scans backwards from the marker and counts spaces, so "#1" removes one word and "#2"
          ' removes two. For "Phone: 123 #1kd rest", the spaces at index 10 and 6 are counted,
          ' beginPos becomes 7, and the result is "Phone:  rest".
          For i4 As Integer = strFirstpart.Length - 1 To 0 Step -1

            'check if the char is a space
            If strFirstpart.Substring(i4, 1) = " " Then
              nCount += 1
              'add search count for #2

              If nCount = I3 + 1 Then
                ' If there are too few spaces, beginPos stays 0 and all text before the marker is
                ' removed.
                beginPos = i4 + 1
                Exit For
              End If
            End If

          Next

          Dim myPosLeft As Integer = newPos - beginPos
          ' newPos - myPosLeft equals beginPos, so the kept prefix ends where the counted space
          ' ends.
          strFirstpart = strFirstpart.Substring(0, newPos - myPosLeft)
          strSecondPart = strSecondPart.Substring(cSerchSTR.Length)
          str_Source = strFirstpart & strSecondPart
        End If
      Next

      Return str_Source
    Catch ex As Exception
      ' Logging is wrapped in its own Try so that a failure while logging still returns the
      ' unmodified source.
      Try
        Log.Debug("ReplaceHashNumberInHTM ERROR: " & ex.Message & Environment.NewLine & Environment.NewLine & str_Var & Environment.NewLine & Environment.NewLine & str_Source, EventLogEntryType.Error)
        Return str_Source
      Catch ex1 As Exception
        Log.Debug("ReplaceHashNumberInHTM ERROR EX1: " & ex1.Message, EventLogEntryType.Error)
        Return str_Source
      End Try
    End Try

  End Function

  ''' <summary>
  ''' Works like the space-counting loop, but the cut starts at the nearest INI_Replace2 character
  ''' before the marker, and that character is removed as well.
  ''' </summary>
  Private Shared Function ReplaceHashNumberToSearchValue(ByVal str_Source As String, ByVal str_Var As String,
                                                         ByVal mySettings As clsCISignSettings) As String

    Dim beginPos As Integer
    If mySettings Is Nothing Then
      If Debugmode Then Log.Debug("ReplaceHashNumberToSearchValue Settings are nothing!", EventLogEntryType.Error)
      Return str_Source
    End If
    Try
      'someting like "#2kd"
      If str_Source.IndexOf(str_Var, StringComparison.Ordinal) = -1 Then
        If Debugmode Then Log.Debug("ReplaceHashNumberToSearchValue Var not found: " & str_Var)
        Return str_Source
      End If

      Dim strFirstpart As String = String.Empty
      Dim strSecondPart As String = String.Empty

      Dim nCount As Integer = 0
      For I3 = 1 To 2 '2 tries
        nCount = 0
        beginPos = 0

        Dim cSerchSTR As String = "#" & I3.ToString() & str_Var

        Dim newPos As Integer = str_Source.IndexOf(cSerchSTR, StringComparison.Ordinal)

        If newPos > -1 Then
          strFirstpart = str_Source.Substring(0, newPos)
          strSecondPart = str_Source.Substring(newPos)

          For i4 As Integer = strFirstpart.Length - 1 To 0 Step -1
            ' Each single character is compared with the whole setting, so only a one-character
            ' setting can ever match. With "|", "a|b|c #1kd!" becomes "a|b!".
            If strFirstpart.Substring(i4, 1) = mySettings.INI_Replace2 Then
              nCount += 1
              If nCount = 1 Then

                beginPos = i4
                Exit For
              End If
            End If

          Next

          Dim myPosLeft As Integer = newPos - beginPos
          strFirstpart = strFirstpart.Substring(0, newPos - myPosLeft)
          strSecondPart = strSecondPart.Substring(cSerchSTR.Length)
          str_Source = strFirstpart & strSecondPart
        End If
      Next

      Return str_Source
    Catch ex As Exception
      Log.Debug("ReplaceHashNumberToSearchValue ERROR: " & ex.Message, EventLogEntryType.Error)
      Return str_Source
    End Try
  End Function

#End Region

#Region "Replace @Fill in TXT"
  'Fills the line until @@Fill(x) to the length of x with spaces.
  Public Shared Function ReplaceFillVarInTXT(ByVal str_Source As String) As String

    Dim strStart As String
    Dim strFill As String
    Dim nBeginPos As Integer
    Dim nEndPos As Integer
    Dim nCount As Integer
    Dim nNewCount As Integer
    Dim nLinebreakPos As Integer

    Try
      ' Each pass replaces the first "@@Fill(n)" in the text, so markers are processed from left
      ' to right until none are left. If a ")" or a valid integer is missing, an exception is
      ' thrown and the text is returned as it stands.
      Do While InStr(str_Source, "@@Fill(") > 0
        nBeginPos = InStr(str_Source, "@@Fill(")
        nEndPos = InStr(nBeginPos, str_Source, ")")
        nCount = Convert.ToInt32(Mid(str_Source, nBeginPos + 7, nEndPos - nBeginPos - 7))

        strStart = str_Source
        str_Source = Left(strStart, nBeginPos - 1)

        'create Length to fill the @@Fill
        nLinebreakPos = InStr(StrReverse(str_Source), vbLf & vbCr)
        If nLinebreakPos = 0 Then
          nLinebreakPos = nBeginPos
        End If
        strFill = Left(strStart, nBeginPos - 1)
        ' This adds nCount minus the current column in spaces, and none if the line is already
        ' that long. For "Name:@@Fill(10)X", positions 6 to 10 add 5 spaces, so "X" starts after
        ' column 10.
        For nNewCount = nLinebreakPos To nCount
          strFill = strFill & " "
        Next

        'add rest behind @@Fill
        strFill = strFill & Mid(strStart, nEndPos + 1)
        str_Source = strFill
      Loop


      Return str_Source
    Catch ex As Exception
      Return str_Source
    End Try

  End Function
#End Region

#Region "Replace a Variable in a MailBody with given Extension"
  Public Shared Function ReplaceByType(ByVal myExtension As myFormat, ByVal str_source As String, ByVal str_Var As String) As String

    ' Any format other than htm, rtf or txt returns the body unchanged.
    Select Case myExtension
      Case myFormat.htm
        Return ReplaceInHTM(str_source, str_Var)
      Case myFormat.rtf
        Return ReplaceInRTF(str_source, str_Var)
      Case myFormat.txt
        Return ReplaceInTXT(str_source, str_Var)
      Case Else
        Return str_source
    End Select
  End Function
#End Region

#Region "Replace a Variable in a HTML Mailbody"
  Public Shared Function ReplaceInHTM(ByVal str_Source As String, ByVal str_Var As String) As String

    Dim nPos As Integer
    Dim nPosbr As Integer
    Dim nPosHR As Integer
    Dim nPosL As Integer
    Dim nPosT As Integer
    Dim strStart As String
    Dim strSL As String
    Dim strST As String
    Dim strSE As String
    Dim bCommented As Boolean
    Dim nPosTD As Integer
    Dim nPosD2 As Integer

    Try
      If FreeDemo Then Return str_Source

      'Loop all Replacements
      Do While InStr(str_Source, str_Var) > 0

        ' "<br />" is collapsed to the four-character "<br>" so that the searches and offsets
        ' below deal with only one form. It is expanded again after each removal.
        str_Source = str_Source.Replace("<br />", "<br>")

        nPos = InStr(str_Source, str_Var) - 1

        If nPos = -1 Then
          If Debugmode Then Log.Debug("ReplaceInHTM Not found - EXIT " & str_Var)
          Return str_Source
        End If

        ' nPos is zero-based, so using it as InStr's one-based start begins the search one
        ' character before the variable.
        nPosbr = InStr(Math.Max(nPos, 1), str_Source, "<br>", CompareMethod.Binary)
        nPosHR = InStr(Math.Max(nPos, 1), str_Source, "<hr>", CompareMethod.Binary)
        ' An "<hr>" that comes before the next "<br>" ends the line instead. The -4 cancels the +4
        ' below, so the "<hr>" is kept, while a "<br>" is cut away with the line.
        If nPosHR > 0 AndAlso nPosHR < nPosbr Then
          nPosbr = nPosHR
          nPosbr = nPosbr - 4
        End If

        If nPosbr > 0 Then nPosbr = nPosbr + 4
        bCommented = False

        ' If the body contains "<!-- <br" anywhere, table cell boundaries are ignored for every
        ' occurrence.
        If str_Source.ToLower().IndexOf("<!-- <br") > -1 Then
          bCommented = True
        End If

        If Not bCommented Then
          ' A closing "</td>" before the line break ends the line there and keeps the cell closed.
          ' It counts only when a "<br>" also follows.
          nPosTD = InStr(Math.Max(nPos, 1), str_Source, "</td>", CompareMethod.Binary)
          If nPosTD > 0 AndAlso nPosTD < nPosbr Then
            nPosbr = nPosTD
          End If
        End If
        ' No break after the variable: the line ends with the variable, the text after it stays.
        If nPosbr = 0 Then nPosbr = nPos + str_Var.Length + 1
        strStart = str_Source
        str_Source = Left(strStart, nPos)
        strSE = StrReverse(str_Source)
        ' Searching the reversed prefix finds the nearest "<br>" or "<hr>" before the variable,
        ' counted backwards from it.
        nPosL = InStr(strSE, ">rb<", CompareMethod.Binary)
        nPosT = InStr(strSE, ">rh<", CompareMethod.Binary)
        If nPosT > 0 AndAlso nPosT < nPosL Then
          nPosL = nPosT
        End If
        If Not bCommented Then
          nPosD2 = InStr(strSE, "dt<", CompareMethod.Binary)
          If nPosD2 > 0 Then
            ' An opening "<td" nearer than that break means the line starts inside the cell, so
            ' the whole prefix is kept.
            If nPosD2 <= nPosL Then nPosL = 0
          End If
        End If
        If nPosL = 0 Then
          strSL = Mid(strStart, nPosbr)
          strSL = str_Source & strSL
          strSL = strSL.Replace("<br>", "<br />")
          str_Source = strSL
        Else
          ' This keeps text up to and including the earlier break. For "A<br>Tel: %t<br>B", nPos
          ' 10 and nPosL 6 give Left 5 = "A<br>", and the result is "A<br />B".
          nPos = nPos - nPosL + 1
          strSL = Left(strStart, nPos)
          strST = Mid(strStart, nPosbr)
          strSL = strSL & strST
          strSL = strSL.Replace("<br>", "<br />")
          str_Source = strSL
        End If

      Loop

      Return str_Source
    Catch ex As Exception
      Return str_Source
    End Try

  End Function
#End Region

#Region "Replace a Variable in a RTF Mailbody"
  Public Shared Function ReplaceInRTF(ByVal str_Source As String, ByVal str_Var As String) As String

    Dim nPos As Integer
    Dim nPosbr As Integer
    Dim nPosL As Integer
    Dim strStart As String
    Dim strSL As String
    Dim breakvar As String
    Dim nPosHL As Integer
    Dim i As Integer

    Try
      breakvar = "\line"
      If FreeDemo Then Return str_Source

      'Loop all Replacements
      Do
        i += 1
        ' The counter caps the loop at 19 removals, so a variable that keeps reappearing cannot
        ' loop forever.
        If i = 20 Then
          Log.Debug("ReplaceInRTF ERROR EXIT after 5 LOOPS:" & str_Var, EventLogEntryType.Error)
          Return str_Source
        End If
        If InStr(str_Source, str_Var) <= 0 Then Exit Do

        nPos = InStr(str_Source, str_Var) - 1
        Dim nAfterVar As Integer = nPos + str_Var.Length + 1

        ' The line ends at the next "\line" or at an earlier "\cell". Both tokens are five
        ' characters long, which the skip below relies on.
        nPosbr = InStr(nPos, str_Source, breakvar)
        nPosHL = InStr(nPos, str_Source, "\cell")
        If nPosHL > 0 AndAlso nPosHL < nPosbr Then nPosbr = nPosHL
        strStart = str_Source
        str_Source = Left(strStart, nPos)
        strSL = StrReverse(str_Source)
        nPosL = InStr(strSL, StrReverse(breakvar))

        ' "lbtni\" is "\intbl" reversed. A table paragraph marker nearer than the preceding
        ' "\line" means the line starts in the table, so the prefix is kept whole.
        Dim nPosL2 As Integer = InStr(strSL, "lbtni\")
        If nPosL2 > 0 Then
          If nPosL2 <= nPosL Then nPosL = 0
        End If

        If nPosL = 0 Then
          ' With no earlier break, the closing break itself is skipped. If there is no closing
          ' break, only the variable is removed.
          strSL = If(nPosbr > 0, Mid(strStart, nPosbr + breakvar.Length), Mid(strStart, nAfterVar))
          str_Source = str_Source & strSL
        Else
          ' This drops the earlier "\line" and keeps the closing break. For "a\line b %x\line c",
          ' nPos 9 and nPosL 4 give Left 1 = "a" plus "\line c".
          nPos = nPos - nPosL - 4
          strSL = Left(strStart, nPos)
          strSL = strSL & If(nPosbr > 0, Mid(strStart, nPosbr), Mid(strStart, nAfterVar))
          str_Source = strSL
        End If

      Loop

      Return str_Source
    Catch ex As Exception
      Return str_Source
    End Try

  End Function
#End Region

#Region "AutoAddGroupAtRuntime"
  Public Shared Function AutoAddGroupAtRuntime(cUser As OofUser, mySettings As clsCISignSettings) As OofUser

    Try
      Dim myMemberList As List(Of String)
      myMemberList = cUser.MemberOf
      ' ConvertAll builds a separate lowercase list for case-insensitive duplicate checks. New
      ' groups still go into cUser.MemberOf in their configured spelling.
      myMemberList = myMemberList.ConvertAll(Function(low As String) low.ToLowerInvariant())
      For myGroupIdx As Integer = 0 To mySettings.INI_4_DefAutoGroup.Count - 1
        If mySettings.INI_4_DefAutoGroup(myGroupIdx) Is Nothing Then
          Continue For
        End If
        ' Fields are: 0 the value passed to DidValueHaveSearchValue, 1 the search values, 2 the
        ' group added on a match, 3 the group added on no match, and 4 a group the user must be
        ' in. An entry with too few fields throws, which ends processing and returns the user as
        ' modified so far.
        Dim mySplitStr As String() = mySettings.INI_4_DefAutoGroup(myGroupIdx).Split(";"c)
        ' An empty fifth field becomes "*" and is still passed to FoundUserInGroup.
        If mySplitStr.Length > 4 AndAlso String.IsNullOrEmpty(mySplitStr(4)) Then
          mySplitStr(4) = "*"
        End If

        If String.IsNullOrEmpty(mySplitStr(0)) Then
          Continue For
        End If

        Dim mySearchSplit As String() = mySplitStr(1).Split("|"c)
        Dim OneOfFilterFoundOK As Boolean = True
        Dim IsSearchedValue As Boolean

        For StringSearchIDX As Integer = 0 To mySearchSplit.Length - 1
          If Not OneOfFilterFoundOK Then
            IsSearchedValue = False
            Exit For
          End If

          ' The placeholders let a search value contain ";" and spaces even though the entry is
          ' split on ";". Any one matching alternative is enough.
          mySearchSplit(StringSearchIDX) = mySearchSplit(StringSearchIDX).Replace("[semicolon]", ";").Replace("[semikolon]", ";").Replace("[space]", " ")
          IsSearchedValue = DidValueHaveSearchValue(mySplitStr(0), mySearchSplit(StringSearchIDX), cUser)
          If Debugmode Then Log.Debug("AutoAddGroupAtRuntime IsSearchedValue: " & IsSearchedValue.ToString() & " --- " & mySplitStr(0) & " --- " & mySplitStr(1), EventLogEntryType.Information)
          If IsSearchedValue Then Exit For

        Next

        If IsSearchedValue Then
          Dim FoundUserInADGroup As Boolean = True
          If mySplitStr.Length > 4 AndAlso Not String.IsNullOrEmpty(mySplitStr(4)) Then
            FoundUserInADGroup = FoundUserInGroup(mySplitStr(4), cUser, mySettings)
          End If

          If FoundUserInADGroup Then
            If Not String.IsNullOrEmpty(mySplitStr(2)) Then
              ' Adding to both lists stops later entries from adding the same group twice.
              If Not myMemberList.Contains(mySplitStr(2).ToLower) Then
                cUser.MemberOf.Add(mySplitStr(2))
                myMemberList.Add(mySplitStr(2).ToLower)
                If Debugmode Then Log.Debug("AutoAddGroupAtRuntime UserGroup added (FOUND): " & mySplitStr(2), EventLogEntryType.Information)
              Else
                If Debugmode Then Log.Debug("AutoAddGroupAtRuntime UserGroup - User was already in Group (FOUND): " & mySplitStr(2), EventLogEntryType.Information)
              End If
            End If
          Else
            If Debugmode Then Log.Debug("AutoAddGroupAtRuntime UserGroup NOT added while User not in given Group." & mySplitStr(4), EventLogEntryType.Information)
          End If
        Else
          ' The not-found group is added only when field 3 is set, and it is still gated by the
          ' group in field 4.
          If Not String.IsNullOrEmpty(mySplitStr(3)) Then
            Dim FoundUserInADGroup As Boolean = True
            If mySplitStr.Length > 4 AndAlso Not String.IsNullOrEmpty(mySplitStr(4)) Then
              FoundUserInADGroup = FoundUserInGroup(mySplitStr(4), cUser, mySettings)
            End If

            If FoundUserInADGroup Then
              If Not myMemberList.Contains(mySplitStr(3).ToLower) Then
                cUser.MemberOf.Add(mySplitStr(3))
                myMemberList.Add(mySplitStr(3).ToLower)
                If Debugmode Then Log.Debug("AutoAddGroupAtRuntime UserGroup added (NOTFOUND): " & mySplitStr(3), EventLogEntryType.Information)
              Else
                If Debugmode Then Log.Debug("AutoAddGroupAtRuntime UserGroup - User was already in Group (NOTFOUND): " & mySplitStr(3), EventLogEntryType.Information)
              End If
            Else
              If Debugmode Then Log.Debug("AutoAddGroupAtRuntime UserGroup NOT added while User not in given Group." & mySplitStr(4), EventLogEntryType.Information)
            End If
          End If
        End If
      Next

      Return cUser
    Catch ex As Exception
      ' On any exception the same user object comes back with whatever groups were already added.
      Log.Error("ERROR AutoAddGroupAtRuntime: " & ex.ToString)
      Return cUser
    End Try


  End Function
#End Region

End Class
