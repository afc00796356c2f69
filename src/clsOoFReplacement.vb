Imports System.Globalization
''' <summary>
''' Fills out-of-office reply templates. Plain text and HTML go through parallel methods with the
''' same placeholder set and order. The HTML versions differ in how a line is bounded and in
''' converting line breaks to &lt;br&gt;.
''' </summary>
Public Class clsOoFReplacement
    ''' <summary>
    ''' The one NLog logger used by every method of the class, created per instance under the class
    ''' name. Failures are written here and processing then carries on or falls back. No method here
    ''' rethrows, so a problem in a template shows only in this log and as text left unreplaced or
    ''' partly replaced.
    ''' </summary>
    Private Log As NLog.Logger = NLog.LogManager.GetLogger("clsOoFReplacement")
    Private Function ReplaceFormattedTXTVariables(ByVal [_user] As OofUser, ByVal g As String, ByVal sDateFormatString As String) As String
        Dim lng As Integer = 0
        Dim sFormator As String
        ' lng caps the loop at 100 passes. Without the cap, text that contains "oofformat" but no
        ' token any branch consumes would loop forever.
        Do While Not (g.IndexOf("oofformat") = -1 Or lng = 100)
            lng += 1
            Try
                ' sFormator is reset at the start of every pass to the given pattern, or to
                ' "dd.MM.yyyy" when none is given. Each branch below then overwrites it with the
                ' pattern cut from its own token before any Format call, so one kind of token
                ' never uses another kind's pattern.
                sFormator = sDateFormatString
                If String.IsNullOrEmpty(sFormator) = True Then
                    sFormator = "dd.MM.yyyy"
                End If


                ' A position above 1 leaves room for the two-character @@ or ## marker that has to
                ' precede the token.
                If g.IndexOf("oofformatfrom") > 1 Then
                    Dim startIndex, len As Integer
                    ' Worked example for g = "Date: @@oofformatfrom(MMMM yyyy)!": startIndex is 8
                    ' and the ")" is at 31, so len is 24 and formatterstr is "oofformatfrom(MMMM
                    ' yyyy)". Inside that string "(" is at 13, so startIndex becomes 14. The ")"
                    ' is at 23, so len becomes 9 and sFormator is "MMMM yyyy". formatterstr holds
                    ' no marker, so each Replace below puts "@@" or "##" in front of it.
                    startIndex = g.IndexOf("oofformatfrom")
                    ' The length runs to the first ")" after the token. Without one, IndexOf gives
                    ' -1, Substring throws, and the outer Catch returns the text as replaced so
                    ' far.
                    len = (g.IndexOf(")", startIndex) - startIndex) + 1
                    ' A token with neither @@ nor ## directly in front matches none of the Replace
                    ' calls below. It is then found again on every pass, the loop runs until its
                    ' 100-pass cap, and the token stays in the text as typed.
                    Dim formatterstr As String = g.Substring(startIndex, len)
                    startIndex = formatterstr.IndexOf("(") + 1
                    len = formatterstr.IndexOf(")") - startIndex
                    ' The pattern ends at the first ")" of the token, so a pattern cannot itself
                    ' contain ")".
                    sFormator = formatterstr.Substring(startIndex, len)

                    ' An empty date removes "@@token " with its trailing space and every line
                    ' holding the ## form, as for the plain placeholders.
                    If [_user].oofFrom = "" Then
                        g = g.Replace("@@" & formatterstr & " ", [_user].oofFrom)
                        g = ReplaceInTXT(g, "##" & formatterstr)
                    End If
                    Try
                        ' After the empty case above has removed "@@token " and the ## lines, this
                        ' branch removes any "@@token" that had no space after it, for example at
                        ' the end of a line or before a full stop. For a set date, CDate parses
                        ' the stored text and Format writes it with the token's pattern in the
                        ' current culture, so "MMMM" gives the month name in that culture's
                        ' language.
                        If String.IsNullOrEmpty([_user].oofFrom) = True Then
                            g = g.Replace("@@" & formatterstr, [_user].oofFrom)
                        Else
                            ' The token's own pattern is used. An unparsable date is logged and
                            ' inserted as stored.
                            g = g.Replace("@@" & formatterstr, Format(CDate([_user].oofFrom), sFormator))
                        End If
                    Catch ex As Exception
                        ' A failed CDate or Format ends up here. The message is logged and the
                        ' stored text replaces the token unchanged, so the reply still shows the
                        ' date as it was stored.
                        Log.Error("Replace Date ooffrom in ReplaceFormattedVariables" & ex.Message)
                        g = g.Replace("@@" & formatterstr, [_user].oofFrom)
                    End Try
                    ' The ## form gets its own Try, so a failure for @@ does not stop the ##
                    ' replacement. With an empty date the ## lines are already gone and this only
                    ' clears leftovers. With a set date, ## shows the same formatted value as @@,
                    ' so the two markers differ only in what an empty date removes.
                    Try
                        If String.IsNullOrEmpty([_user].oofFrom) = True Then
                            g = g.Replace("##" & formatterstr, [_user].oofFrom)
                        Else
                            g = g.Replace("##" & formatterstr, Format(CDate([_user].oofFrom), sFormator))
                        End If
                    Catch ex As Exception
                        Log.Error("Replace Date ooffrom in ReplaceFormattedVariables" & ex.Message)
                        g = g.Replace("##" & formatterstr, [_user].oofFrom)
                    End Try
                  
                End If
                ' Same steps for oofTo.
                If g.IndexOf("oofformatto") > 1 Then
                    Dim startIndex, len As Integer
                    ' None of the four search words "oofformatfrom", "oofformatto", "oofformatat"
                    ' and "oofformatback" begins with another, so each branch picks up only tokens
                    ' of its own kind.
                    startIndex = g.IndexOf("oofformatto")
                    len = (g.IndexOf(")", startIndex) - startIndex) + 1
                    Dim formatterstr As String = g.Substring(startIndex, len)
                    startIndex = formatterstr.IndexOf("(") + 1
                    len = formatterstr.IndexOf(")") - startIndex
                    sFormator = formatterstr.Substring(startIndex, len)

                    If [_user].oofTo = "" Then
                        ' Example with oofTo empty: "until @@oofformatto(dd.MM.) then" becomes
                        ' "until then". A line such as "Back ##oofformatto(dd.MM.)" is cut out,
                        ' leaving a single break between its neighbours.
                        g = g.Replace("@@" & formatterstr & " ", [_user].oofTo)
                        g = ReplaceInTXT(g, "##" & formatterstr)
                    End If
                    Try
                        If String.IsNullOrEmpty([_user].oofTo) = True Then
                            g = g.Replace("@@" & formatterstr, [_user].oofTo)
                        Else
                            g = g.Replace("@@" & formatterstr, Format(CDate([_user].oofTo), sFormator))
                        End If
                    Catch ex As Exception
                        Log.Error("Replace Date oofto in ReplaceFormattedVariables" & ex.Message)
                        g = g.Replace("@@" & formatterstr, [_user].oofTo)
                    End Try
                    Try
                        If String.IsNullOrEmpty([_user].oofTo) = True Then
                            g = g.Replace("##" & formatterstr, [_user].oofTo)
                        Else
                            g = g.Replace("##" & formatterstr, Format(CDate([_user].oofTo), sFormator))
                        End If
                    Catch ex As Exception
                        Log.Error("Replace Date oofto in ReplaceFormattedVariables" & ex.Message)
                        g = g.Replace("##" & formatterstr, [_user].oofTo)
                    End Try
                   
                End If
                ' Same steps for oofAt.
                If g.IndexOf("oofformatat") > 1 Then
                    Dim startIndex, len As Integer
                    ' Several patterns for one date take several passes. With "##oofformatat(dd)"
                    ' before "##oofformatat(MMMM)" in a template, the first pass replaces every
                    ' copy of the (dd) token, and the (MMMM) token is replaced on the next pass.
                    startIndex = g.IndexOf("oofformatat")
                    len = (g.IndexOf(")", startIndex) - startIndex) + 1
                    Dim formatterstr As String = g.Substring(startIndex, len)
                    startIndex = formatterstr.IndexOf("(") + 1
                    len = formatterstr.IndexOf(")") - startIndex
                    sFormator = formatterstr.Substring(startIndex, len)

                    If [_user].oofAt = "" Then
                        g = g.Replace("@@" & formatterstr & " ", [_user].oofAt)
                        g = ReplaceInTXT(g, "##" & formatterstr)
                    End If
                    Try

                        If String.IsNullOrEmpty([_user].oofAt) = True Then
                            g = g.Replace("@@" & formatterstr, [_user].oofAt)
                        Else
                            g = g.Replace("@@" & formatterstr, Format(CDate([_user].oofAt), sFormator))
                        End If
                    Catch ex As Exception
                        Log.Error("Replace Date oofat in ReplaceFormattedVariables" & ex.Message)
                        g = g.Replace("@@" & formatterstr, [_user].oofAt)
                    End Try
                    Try
                        If String.IsNullOrEmpty([_user].oofAt) = True Then
                            g = g.Replace("##" & formatterstr, [_user].oofAt)
                        Else
                            g = g.Replace("##" & formatterstr, Format(CDate([_user].oofAt), sFormator))
                        End If
                    Catch ex As Exception
                        Log.Error("Replace Date oofat in ReplaceFormattedVariables" & ex.Message)
                        g = g.Replace("##" & formatterstr, [_user].oofAt)
                    End Try

                End If
                ' Same steps for oofBack.
                If g.IndexOf("oofformatback") > 1 Then
                    Dim startIndex, len As Integer
                    startIndex = g.IndexOf("oofformatback")
                    len = (g.IndexOf(")", startIndex) - startIndex) + 1
                    Dim formatterstr As String = g.Substring(startIndex, len)
                    startIndex = formatterstr.IndexOf("(") + 1
                    len = formatterstr.IndexOf(")") - startIndex
                    sFormator = formatterstr.Substring(startIndex, len)

                    If [_user].oofBack = "" Then
                        g = g.Replace("@@" & formatterstr & " ", [_user].oofBack)
                        g = ReplaceInTXT(g, "##" & formatterstr)
                    End If
                    Try

                        If String.IsNullOrEmpty([_user].oofBack) = True Then
                            g = g.Replace("@@" & formatterstr, [_user].oofBack)
                        Else
                            g = g.Replace("@@" & formatterstr, Format(CDate([_user].oofBack), sFormator))
                        End If
                    Catch ex As Exception
                        Log.Error("Replace Date oofback in ReplaceFormattedVariables" & ex.Message)
                        g = g.Replace("@@" & formatterstr, [_user].oofBack)
                    End Try
                    Try

                        If String.IsNullOrEmpty([_user].oofBack) = True Then
                            g = g.Replace("##" & formatterstr, [_user].oofBack)
                        Else
                            g = g.Replace("##" & formatterstr, Format(CDate([_user].oofBack), sFormator))
                        End If
                    Catch ex As Exception
                        Log.Error("Replace Date oofback in ReplaceFormattedVariables" & ex.Message)
                        g = g.Replace("##" & formatterstr, [_user].oofBack)
                    End Try

                End If
            Catch ex As Exception
                ' Any failure ends processing and returns g with the replacements made so far.
                Log.Error("ReplaceFormattedVariables: " & ex.Message)
                Return g
            End Try
        Loop
        ' Reached when no "oofformat" is left or after the 100th pass. Tokens still present at
        ' that point stay in the text.
        Return g
    End Function
    ''' <summary>
    ''' Replaces each "FuncMonthEN(Range, m)" with an English month name. m is the last
    ''' comma-separated argument: "MM" or "mm" takes the month of xdate, and any other value is read
    ''' as a month number. Example: "FuncMonthEN(from, MM)" with a date in month 3 gives "March",
    ''' and "FuncMonthEN(to, 12)" gives "December" whatever the date. An xdate of "xx" removes the
    ''' tokens instead. At most 100 passes.
    ''' </summary>
    Private Function FuncMonthEN(ByVal Range As String, ByVal g As String, ByVal xdate As String) As String
        Dim intMonth As Integer = 1
        Dim lng As Integer = 0
        Dim sRange As String
        Dim formatterstr As String
        ' The search word is "FuncMonthEN(" joined directly to Range, so the range word has to
        ' follow the parenthesis without a space. "FuncMonthEN(from, MM)" is matched for Range
        ' "from", but "FuncMonthEN( from, MM)" is not. The first argument only decides which call
        ' handles a token; the month comes from xdate or from the last argument.
        Do While Not (g.IndexOf("FuncMonthEN(" & Range) = -1 Or lng = 100)
            lng += 1
            ' Both strings are cleared at the start of every pass, so nothing from the previous
            ' token is carried into this one.
            sRange = String.Empty
            formatterstr = String.Empty
            Dim startIndex As Integer = g.IndexOf("FuncMonthEN(" & Range)
            If startIndex > -1 Then
                Dim len As Integer
                Dim intSTate As String
                ' len here is the absolute index of the first ")" after the token, not a length;
                ' the argument list ends there.
                len = (g.IndexOf(")", startIndex))
                ' formatterstr runs from the "F" through the ")" inclusive, for example
                ' "FuncMonthEN(from, MM)". The Replace calls below swap every identical copy at
                ' once. A copy written differently, say without the space after the comma, is
                ' another string and is handled in a later pass.
                formatterstr = g.Substring(startIndex, len - startIndex + 1)
                If xdate.ToLower = "xx" Then
                    ' With xdate "xx", in any case since it is lowered, the whole token is deleted
                    ' and the month lookup is skipped. The callers use this to strip tokens whose
                    ' range does not apply, such as the at tokens once a from date is set.
                    g = g.Replace(formatterstr, "")
                    Continue Do
                End If
                ' 12 is the length of "FuncMonthEN(", so sRange is the text between the
                ' parentheses.
                sRange = g.Substring(startIndex + 12, len - startIndex - 12)
                ' Example: for "FuncMonthEN(from, MM)" at index 0 the ")" is at 20, so sRange is
                ' the 8 characters "from, MM". Split gives "from" and " MM", and trimming leaves
                ' "MM" as the last argument.
                Dim Vars() As String = sRange.Split(","c)
                For i As Integer = 0 To Vars.Length - 1
                    Vars(i) = Vars(i).Trim()
                Next

                ' Only the last argument is read. A token with one argument, such as
                ' "FuncMonthEN(from)", has "from" as its last argument. That is not "MM", and CInt
                ' cannot convert it, so the conversion throws.
                intSTate = Vars((Vars.Length - 1))
                ' Only the exact strings "MM" and "mm" take the month of the date; "M", "MMM" or
                ' any other text goes to CInt.
                If intSTate = "MM" OrElse intSTate = "mm" Then
                    ' CDate parses xdate with the current culture's date rules and only its Month
                    ' is used, so day and year have no effect. A parse failure throws out of this
                    ' function, which has no handler of its own.
                    intMonth = CDate(xdate).Month
                Else
                    ' CInt on a value that is not a number throws. This function has no handler,
                    ' so the caller's Catch returns its original template.
                    intMonth = CInt(Vars((Vars.Length - 1)))
                End If

            End If


            ' A number outside 1 to 12 matches no case, so the token stays and the loop runs on to
            ' its pass limit.
            Select Case intMonth
                Case 1
                    ' The English names are fixed strings and do not change with the current
                    ' culture, unlike FuncFormat, which takes its names from a CultureInfo.
                    g = g.Replace(formatterstr, "January")
                Case 2
                    g = g.Replace(formatterstr, "February")
                Case 3
                    g = g.Replace(formatterstr, "March")
                Case 4
                    g = g.Replace(formatterstr, "April")
                Case 5
                    g = g.Replace(formatterstr, "May")
                Case 6
                    g = g.Replace(formatterstr, "June")
                Case 7
                    g = g.Replace(formatterstr, "July")
                Case 8
                    g = g.Replace(formatterstr, "August")
                Case 9
                    g = g.Replace(formatterstr, "September")
                Case 10
                    g = g.Replace(formatterstr, "October")
                Case 11
                    g = g.Replace(formatterstr, "November")
                Case 12
                    g = g.Replace(formatterstr, "December")
            End Select
        Loop
        ' Reached when no token of this range is left or after 100 passes. Tokens still present
        ' then stay in the text as typed.
        Return g
    End Function
    ''' <summary>
    ''' German month names, with the same syntax and rules as FuncMonthEN. "FuncMonthDE(" is also 12
    ''' characters long.
    ''' </summary>
    Private Function FuncMonthDE(ByVal Range As String, ByVal g As String, ByVal xdate As String) As String
        ' Same loop as FuncMonthEN; only the search word and the month names differ. A change to
        ' the parsing rules has to be made in both functions.
        Dim intMonth As Integer = 1
        Dim lng As Integer = 0
        Do While Not (g.IndexOf("FuncMonthDE(" & Range) = -1 Or lng = 100)
            lng += 1
            Dim formatterstr As String = String.Empty
            Dim startIndex As Integer = g.IndexOf("FuncMonthDE(" & Range)
            If startIndex > -1 Then
                Dim len As Integer
                Dim sRange As String
                sRange = String.Empty
                Dim intSTate As String
                len = (g.IndexOf(")", startIndex))
                formatterstr = g.Substring(startIndex, len - startIndex + 1)
                If xdate.ToLower = "xx" Then
                    g = g.Replace(formatterstr, "")
                    Continue Do
                End If
                sRange = g.Substring(startIndex + 12, len - startIndex - 12)
                Dim Vars() As String = sRange.Split(","c)
                For i As Integer = 0 To Vars.Length - 1
                    Vars(i) = Vars(i).Trim()
                Next
                intSTate = Vars((Vars.Length - 1))
                If intSTate = "MM" OrElse intSTate = "mm" Then
                    intMonth = CDate(xdate).Month
                Else
                    ' Same conversion rule as in FuncMonthEN. "MM" or "mm" takes the month of
                    ' xdate, any other last argument must convert with CInt, and a failure goes to
                    ' the caller's handler.
                    intMonth = CInt(Vars((Vars.Length - 1)))
                End If

            End If


            Select Case intMonth
                Case 1
                    ' The names are fixed strings and do not change with the current culture. The
                    ' one for month 3 holds a non-ASCII letter.
                    g = g.Replace(formatterstr, "Januar")
                Case 2
                    g = g.Replace(formatterstr, "Februar")
                Case 3
                    g = g.Replace(formatterstr, "März")
                Case 4
                    g = g.Replace(formatterstr, "April")
                Case 5
                    g = g.Replace(formatterstr, "Mai")
                Case 6
                    g = g.Replace(formatterstr, "Juni")
                Case 7
                    g = g.Replace(formatterstr, "Juli")
                Case 8
                    g = g.Replace(formatterstr, "August")
                Case 9
                    g = g.Replace(formatterstr, "September")
                Case 10
                    g = g.Replace(formatterstr, "Oktober")
                Case 11
                    g = g.Replace(formatterstr, "November")
                Case 12
                    g = g.Replace(formatterstr, "Dezember")
            End Select
        Loop
        Return g
    End Function
    ''' <summary>
    ''' Replaces "FuncFormat(Range, pattern, culture)" with a month or weekday name in the culture
    ''' named by the last argument. pattern, the second-to-last argument, is MMM, MMMM, ddd or dddd;
    ''' anything else inserts "&lt;ERROR in FuncMonth&gt;". Example: "FuncFormat(from, MMMM, de-DE)"
    ''' gives the German full month name of the from date. Errors such as an unknown culture name or
    ''' an unparsable date are logged, and the text is returned as replaced so far.
    ''' </summary>
    Private Function FuncFormat(ByVal Range As String, ByVal g As String, ByVal xdate As String) As String
        ' The Try wraps the whole loop, so the first error stops all further replacement for this
        ' range. Tokens not yet reached stay in the text as typed.
        Try
            Dim lng As Integer = 0
            ' Each pass replaces the token it found, or deletes it for "xx", unless an exception
            ' ends the loop. The 100-pass cap therefore only matters when more than 100 different
            ' spellings of the token are present.
            Do While Not (g.IndexOf("FuncFormat(" & Range) = -1 Or lng = 100)
                lng += 1
                Dim formatterstr As String = String.Empty
                Dim startIndex As Integer = g.IndexOf("FuncFormat(" & Range)
                If startIndex > -1 Then
                    Dim len As Integer
                    len = (g.IndexOf(")", startIndex))
                    formatterstr = g.Substring(startIndex, len - startIndex + 1)
                    If xdate.ToLower = "xx" Then
                        g = g.Replace(formatterstr, "")
                        Continue Do
                    End If
                    Dim sRange As String
                    ' 11 is the length of "FuncFormat(".
                    sRange = g.Substring(startIndex + 11, len - startIndex - 11)

                    Dim Vars() As String = sRange.Split(","c)
                    For i As Integer = 0 To Vars.Length - 1
                        Vars(i) = Vars(i).Trim()
                    Next

                    Dim Language As String
                    ' The culture is the last argument and the pattern the one before it. The
                    ' first argument is only matched, never read, and extra arguments in between
                    ' are ignored: "FuncFormat(from, x, MMMM, en-US)" still reads "MMMM" as the
                    ' pattern.
                    Language = Vars((Vars.Length - 1))
                    ' A culture name that .NET does not know makes the CultureInfo constructor
                    ' throw, which ends the loop through the Catch below. Only the month and day
                    ' names come from this culture.
                    Dim dtfi As DateTimeFormatInfo = New CultureInfo(Language).DateTimeFormat
                    Dim strOut As String = String.Empty
                    Dim xD As Date
                    ' CDate reads xdate with the current culture, not the token's culture, so the
                    ' stored date has to be in a form the running system accepts.
                    xD = CDate(xdate)
                    ' A token with one argument makes Length - 2 equal -1, and the index throws
                    ' into the Catch below.
                    Select Case Vars((Vars.Length - 2))
                        Case "MMM"
                            ' AbbreviatedMonthNames is 0-based with 13 entries, so month m sits at
                            ' m - 1.
                            strOut = dtfi.AbbreviatedMonthNames(xD.Month - 1)
                        Case "MMMM"
                            ' GetMonthName takes the month number 1 to 12 as it is, unlike the
                            ' 0-based array used for MMM.
                            strOut = dtfi.GetMonthName(xD.Month)
                        Case "ddd"
                            ' DayOfWeek counts Sunday as 0, the same order as AbbreviatedDayNames,
                            ' so the enum value is the index.
                            strOut = dtfi.AbbreviatedDayNames(xD.DayOfWeek)
                        Case "dddd"
                            ' GetDayName takes the DayOfWeek value itself. Example: a date that
                            ' falls on a Sunday, with "dddd" and "de-DE", gives "Sonntag".
                            strOut = dtfi.GetDayName(xD.DayOfWeek)
                        Case Else
                            ' Any other pattern, such as "yyyy" or "dd", ends here, and this text
                            ' is written into the reply in place of the token.
                            strOut = "<ERROR in FuncMonth>"
                    End Select
                    ' Every identical copy of the token is replaced in one step.
                    g = g.Replace(formatterstr, strOut)
                End If
            Loop
        Catch ex As Exception
            ' Only the message is logged. g keeps every replacement made before the error and is
            ' returned below.
            Log.Error("FuncFormat: " & ex.Message)

        End Try
        Return g


    End Function

    ''' <summary>
    ''' HTML counterpart of ReplaceFormattedTXTVariables with the same token syntax and pass limit.
    ''' Empty-date lines are removed with ReplaceInHTM, so a line is bounded by &lt;br&gt; or
    ''' &lt;hr&gt;.
    ''' </summary>
    Private Function ReplaceFormattedHTMVariables(ByVal [_user] As OofUser, ByVal g As String, cSettings As Settings) As String
        Dim lng As Integer = 0
        Dim sFormator As String
            Do While Not (g.IndexOf("oofformat") = -1 Or lng = 100)
                lng += 1
                Try
                    ' The fallback pattern is read from the settings object here, whereas the text
                    ' version receives the pattern string as an argument. In both, the pattern cut
                    ' from each token replaces it before use.
                    sFormator = cSettings.DateFormatString
                    If String.IsNullOrEmpty(sFormator) = True Then
                        sFormator = "dd.MM.yyyy"
                    End If

                    If g.IndexOf("oofformatfrom") > 1 Then
                        Dim startIndex, len As Integer
                        startIndex = g.IndexOf("oofformatfrom")
                        len = (g.IndexOf(")", startIndex) - startIndex) + 1
                        Dim formatterstr As String = g.Substring(startIndex, len)
                        startIndex = formatterstr.IndexOf("(") + 1
                        len = formatterstr.IndexOf(")") - startIndex
                        sFormator = formatterstr.Substring(startIndex, len)

                        ' Same empty-date rule as in the text version, except that ReplaceInHTM
                        ' bounds the removed stretch by tags instead of CRLF. It also rewrites
                        ' every <br> in the text as <br />.
                        If [_user].oofFrom = "" Then
                            g = g.Replace("@@" & formatterstr & " ", [_user].oofFrom)
                            g = ReplaceInHTM(g, "##" & formatterstr)
                        End If
                        Try
                            If String.IsNullOrEmpty([_user].oofFrom) = True Then
                                g = g.Replace("@@" & formatterstr, [_user].oofFrom)
                            Else
                                g = g.Replace("@@" & formatterstr, Format(CDate([_user].oofFrom), sFormator))
                            End If
                        Catch ex As Exception
                            Log.Error("Replace Date ooffrom in ReplaceFormattedVariables" & ex.Message)
                            g = g.Replace("@@" & formatterstr, [_user].oofFrom)
                        End Try
                        Try
                            If String.IsNullOrEmpty([_user].oofFrom) = True Then
                                g = g.Replace("##" & formatterstr, [_user].oofFrom)
                            Else
                                g = g.Replace("##" & formatterstr, Format(CDate([_user].oofFrom), sFormator))
                            End If
                        Catch ex As Exception
                            Log.Error("Replace Date ooffrom in ReplaceFormattedVariables" & ex.Message)
                            g = g.Replace("##" & formatterstr, [_user].oofFrom)
                        End Try
                        

                    End If
                    If g.IndexOf("oofformatto") > 1 Then
                        Dim startIndex, len As Integer
                        startIndex = g.IndexOf("oofformatto")
                        len = (g.IndexOf(")", startIndex) - startIndex) + 1
                        Dim formatterstr As String = g.Substring(startIndex, len)
                        startIndex = formatterstr.IndexOf("(") + 1
                        len = formatterstr.IndexOf(")") - startIndex
                        sFormator = formatterstr.Substring(startIndex, len)

                        If [_user].oofTo = "" Then
                            g = g.Replace("@@" & formatterstr & " ", [_user].oofTo)
                            g = ReplaceInHTM(g, "##" & formatterstr)
                        End If
                        Try
                            If String.IsNullOrEmpty([_user].oofTo) = True Then
                                g = g.Replace("@@" & formatterstr, [_user].oofTo)
                            Else
                                g = g.Replace("@@" & formatterstr, Format(CDate([_user].oofTo), sFormator))
                            End If
                        Catch ex As Exception
                            Log.Error("Replace Date oofto in ReplaceFormattedVariables" & ex.Message)
                            g = g.Replace("@@" & formatterstr, [_user].oofTo)
                        End Try
                        Try
                            If String.IsNullOrEmpty([_user].oofTo) = True Then
                                g = g.Replace("##" & formatterstr, [_user].oofTo)
                            Else
                                g = g.Replace("##" & formatterstr, Format(CDate([_user].oofTo), sFormator))
                            End If
                        Catch ex As Exception
                            Log.Error("Replace Date oofto in ReplaceFormattedVariables" & ex.Message)
                            g = g.Replace("##" & formatterstr, [_user].oofTo)
                        End Try
                       
                    End If
                    If g.IndexOf("oofformatat") > 1 Then
                        Dim startIndex, len As Integer
                        startIndex = g.IndexOf("oofformatat")
                        len = (g.IndexOf(")", startIndex) - startIndex) + 1
                        Dim formatterstr As String = g.Substring(startIndex, len)
                        startIndex = formatterstr.IndexOf("(") + 1
                        len = formatterstr.IndexOf(")") - startIndex
                        sFormator = formatterstr.Substring(startIndex, len)

                        If [_user].oofAt = "" Then
                            g = g.Replace("@@" & formatterstr & " ", [_user].oofAt)
                            g = ReplaceInHTM(g, "##" & formatterstr)
                        End If
                        Try
                            If String.IsNullOrEmpty([_user].oofAt) = True Then
                                g = g.Replace("@@" & formatterstr, [_user].oofAt)
                            Else
                                g = g.Replace("@@" & formatterstr, Format(CDate([_user].oofAt), sFormator))
                            End If

                        Catch ex As Exception
                            Log.Error("Replace Date oofat in ReplaceFormattedVariables" & ex.Message)
                            g = g.Replace("@@" & formatterstr, [_user].oofAt)
                        End Try
                        Try
                            If String.IsNullOrEmpty([_user].oofAt) = True Then
                                g = g.Replace("##" & formatterstr, [_user].oofAt)
                            Else
                                g = g.Replace("##" & formatterstr, Format(CDate([_user].oofAt), sFormator))
                            End If
                        Catch ex As Exception
                            Log.Error("Replace Date oofat in ReplaceFormattedVariables" & ex.Message)
                            g = g.Replace("##" & formatterstr, [_user].oofAt)
                        End Try
                        

                    End If
                    If g.IndexOf("oofformatback") > 1 Then
                        Dim startIndex, len As Integer
                        startIndex = g.IndexOf("oofformatback")
                        len = (g.IndexOf(")", startIndex) - startIndex) + 1
                        Dim formatterstr As String = g.Substring(startIndex, len)
                        startIndex = formatterstr.IndexOf("(") + 1
                        len = formatterstr.IndexOf(")") - startIndex
                        sFormator = formatterstr.Substring(startIndex, len)

                        If [_user].oofBack = "" Then
                            g = g.Replace("@@" & formatterstr & " ", [_user].oofBack)
                            g = ReplaceInHTM(g, "##" & formatterstr)
                        End If
                        Try


                            If String.IsNullOrEmpty([_user].oofBack) = True Then
                                g = g.Replace("@@" & formatterstr, [_user].oofBack)
                            Else
                                g = g.Replace("@@" & formatterstr, Format(CDate([_user].oofBack), sFormator))
                            End If
                        Catch ex As Exception
                            Log.Error("Replace Date oofback in ReplaceFormattedVariables" & ex.Message)
                            g = g.Replace("@@" & formatterstr, [_user].oofBack)
                        End Try
                        Try

                            If String.IsNullOrEmpty([_user].oofBack) = True Then
                                g = g.Replace("##" & formatterstr, [_user].oofBack)
                            Else
                                g = g.Replace("##" & formatterstr, Format(CDate([_user].oofBack), sFormator))
                            End If
                        Catch ex As Exception
                            Log.Error("Replace Date oofback in ReplaceFormattedVariables" & ex.Message)
                            g = g.Replace("##" & formatterstr, [_user].oofBack)
                        End Try

                    End If
                Catch ex As Exception
                    Log.Error("ReplaceFormattedVariables: " & ex.Message)
                    ' Errors outside the inner handlers, such as a token with no ")" after it, end
                    ' the loop here and return the text as replaced so far.
                    Return g
                End Try
            Loop
            Return g
        End Function

    Public Function ReplaceTxTVariable(ByVal [_user] As OofUser, ByVal s As String, ByVal MessageIsForExternal As Boolean, cSettings As Settings) As String
        Try
            Dim sTxtToFind As String = s
            ' An empty or Nothing template gives "" at once.
            If String.IsNullOrEmpty(sTxtToFind) Then
                Return String.Empty
            End If
            ' Nothing = "" is True in VB, so a Nothing field takes the empty path. String.Replace
            ' with a null replacement removes the match, so the two calls below leave no tag
            ' behind for an empty value.
            If _user.givenName = "" Then
                ' Example with givenName empty: "Dear @@givenName @@sn," becomes "Dear @@sn,", and
                ' a line "First name: ##givenName" is cut out whole by ReplaceInTXT. The @@sn is
                ' filled further down.
                sTxtToFind = sTxtToFind.Replace("@@givenName ", _user.givenName)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##givenName")
            End If
            ' With a value set, both markers give the same text: "Hi @@givenName" and "Hi
            ' ##givenName" both become "Hi " followed by the name. They differ only in what an
            ' empty value removes.
            sTxtToFind = sTxtToFind.Replace("@@givenName", _user.givenName)
            sTxtToFind = sTxtToFind.Replace("##givenName", _user.givenName)

            If _user.initials = "" Then
                sTxtToFind = sTxtToFind.Replace("@@initials ", _user.initials)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##initials")
            End If
            sTxtToFind = sTxtToFind.Replace("@@initials", _user.initials)
            sTxtToFind = sTxtToFind.Replace("##initials", _user.initials)

            If _user.sn = "" Then
                sTxtToFind = sTxtToFind.Replace("@@sn ", _user.sn)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##sn")
            End If
            sTxtToFind = sTxtToFind.Replace("@@sn", _user.sn)
            sTxtToFind = sTxtToFind.Replace("##sn", _user.sn)

            If _user.personalInfo = "" Then
                sTxtToFind = sTxtToFind.Replace("@@personalInfo ", _user.personalInfo)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##personalInfo")
            End If
            sTxtToFind = sTxtToFind.Replace("@@personalInfo", _user.personalInfo)
            sTxtToFind = sTxtToFind.Replace("##personalInfo", _user.personalInfo)

            If _user.DisplayName = "" Then
                sTxtToFind = sTxtToFind.Replace("@@displayName ", _user.DisplayName)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##displayName")
            End If
            sTxtToFind = sTxtToFind.Replace("@@displayName", _user.DisplayName)
            sTxtToFind = sTxtToFind.Replace("##displayName", _user.DisplayName)

            If _user.Description = "" Then
                sTxtToFind = sTxtToFind.Replace("@@description ", _user.Description)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##description")
            End If
            sTxtToFind = sTxtToFind.Replace("@@description", _user.Description)
            sTxtToFind = sTxtToFind.Replace("##description", _user.Description)

            If _user.PhysicalDeliveryOfficeName = "" Then
                sTxtToFind = sTxtToFind.Replace("@@PhysicalDeliveryOfficeName ", _user.PhysicalDeliveryOfficeName)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##PhysicalDeliveryOfficeName")
            End If
            sTxtToFind = sTxtToFind.Replace("@@PhysicalDeliveryOfficeName", _user.PhysicalDeliveryOfficeName)
            sTxtToFind = sTxtToFind.Replace("##PhysicalDeliveryOfficeName", _user.PhysicalDeliveryOfficeName)

            If _user.TelephoneNumber = "" Then
                sTxtToFind = sTxtToFind.Replace("@@telephoneNumber ", _user.TelephoneNumber)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##telephoneNumber")
            End If
            sTxtToFind = sTxtToFind.Replace("@@telephoneNumber", _user.TelephoneNumber)
            sTxtToFind = sTxtToFind.Replace("##telephoneNumber", _user.TelephoneNumber)

            If _user.otherTelephone = "" Then
                sTxtToFind = sTxtToFind.Replace("@@otherTelephone ", _user.otherTelephone)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##otherTelephone")
            End If
            sTxtToFind = sTxtToFind.Replace("@@otherTelephone", _user.otherTelephone)
            sTxtToFind = sTxtToFind.Replace("##otherTelephone", _user.otherTelephone)

            ' mailNickname has to run before mail because "@@mail" and "##mail" are prefixes of
            ' the mailNickname placeholders, and String.Replace matches substrings.
            If _user.MailNickName = "" Then
                sTxtToFind = sTxtToFind.Replace("@@mailNickname ", _user.MailNickName)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##mailNickname")
            End If
            sTxtToFind = sTxtToFind.Replace("@@mailNickname", _user.MailNickName)
            sTxtToFind = sTxtToFind.Replace("##mailNickname", _user.MailNickName)
            ' With LowerCaseMail set, Mail must not be Nothing. ToLower would throw and the outer
            ' Catch would return the template untouched. The lowered address is written back into
            ' _user.Mail.
            If cSettings.LowerCaseMail Then _user.Mail = _user.Mail.ToLower
            If _user.Mail = "" Then
                sTxtToFind = sTxtToFind.Replace("@@mail ", _user.Mail)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##mail")
            End If
            sTxtToFind = sTxtToFind.Replace("@@mail", _user.Mail)
            sTxtToFind = sTxtToFind.Replace("##mail", _user.Mail)

            If _user.wWWHomepage = "" Then
                sTxtToFind = sTxtToFind.Replace("@@wWWHomepage ", _user.wWWHomepage)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##wWWHomepage")
            End If
            sTxtToFind = sTxtToFind.Replace("@@wWWHomepage", _user.wWWHomepage)
            sTxtToFind = sTxtToFind.Replace("##wWWHomepage", _user.wWWHomepage)

            If _user.url = "" Then
                sTxtToFind = sTxtToFind.Replace("@@url ", _user.url)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##url")
            End If
            sTxtToFind = sTxtToFind.Replace("@@url", _user.url)
            sTxtToFind = sTxtToFind.Replace("##url", _user.url)

            ' streetAdress runs before st because "@@st" and "##st" are prefixes of the
            ' streetAdress placeholders.
            If _user.streetAdress = "" Then
                sTxtToFind = sTxtToFind.Replace("@@streetAdress ", _user.streetAdress)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##streetAdress")
            End If
            sTxtToFind = sTxtToFind.Replace("@@streetAdress", _user.streetAdress)
            sTxtToFind = sTxtToFind.Replace("##streetAdress", _user.streetAdress)

            If _user.postOfficeBox = "" Then
                sTxtToFind = sTxtToFind.Replace("@@postOfficeBox ", _user.postOfficeBox)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##postOfficeBox")
            End If
            sTxtToFind = sTxtToFind.Replace("@@postOfficeBox", _user.postOfficeBox)
            sTxtToFind = sTxtToFind.Replace("##postOfficeBox", _user.postOfficeBox)

            ' logonWorkstations runs before l because "@@l" and "##l" are prefixes of the
            ' logonWorkstations placeholders.
            If _user.logonWorkstations = "" Then
                sTxtToFind = sTxtToFind.Replace("@@logonWorkstations ", _user.logonWorkstations)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##logonWorkstations")
            End If
            sTxtToFind = sTxtToFind.Replace("@@logonWorkstations", _user.logonWorkstations)
            sTxtToFind = sTxtToFind.Replace("##logonWorkstations", _user.logonWorkstations)

            If _user.l = "" Then
                sTxtToFind = sTxtToFind.Replace("@@l ", _user.l)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##l")
            End If
            sTxtToFind = sTxtToFind.Replace("@@l", _user.l)
            sTxtToFind = sTxtToFind.Replace("##l", _user.l)

            If _user.st = "" Then
                sTxtToFind = sTxtToFind.Replace("@@st ", _user.st)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##st")
            End If
            sTxtToFind = sTxtToFind.Replace("@@st", _user.st)
            sTxtToFind = sTxtToFind.Replace("##st", _user.st)

            If _user.postalCode = "" Then
                sTxtToFind = sTxtToFind.Replace("@@postalCode ", _user.postalCode)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##postalCode")
            End If
            sTxtToFind = sTxtToFind.Replace("@@postalCode", _user.postalCode)
            sTxtToFind = sTxtToFind.Replace("##postalCode", _user.postalCode)

            ' String.Replace compares ordinally and with case, so "@@CO" does not match "@@co" or
            ' "@@company". A template has to spell each placeholder with the capitals used here.
            If _user.CO = "" Then
                sTxtToFind = sTxtToFind.Replace("@@CO ", _user.CO)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##CO")
            End If
            sTxtToFind = sTxtToFind.Replace("@@CO", _user.CO)
            sTxtToFind = sTxtToFind.Replace("##CO", _user.CO)

            If _user.UserPrincipalName = "" Then
                sTxtToFind = sTxtToFind.Replace("@@UserPrincipalName ", _user.UserPrincipalName)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##UserPrincipalName")
            End If
            sTxtToFind = sTxtToFind.Replace("@@UserPrincipalName", _user.UserPrincipalName)
            sTxtToFind = sTxtToFind.Replace("##UserPrincipalName", _user.UserPrincipalName)

            If _user.Login = "" Then
                ' The sAMAccountName placeholders are filled from the Login field.
                sTxtToFind = sTxtToFind.Replace("@@sAMAccountName ", _user.Login)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##sAMAccountName")
            End If
            sTxtToFind = sTxtToFind.Replace("@@sAMAccountName", _user.Login)
            sTxtToFind = sTxtToFind.Replace("##sAMAccountName", _user.Login)

            If _user.profilePath = "" Then
                sTxtToFind = sTxtToFind.Replace("@@profilePath ", _user.profilePath)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##profilePath")
            End If
            sTxtToFind = sTxtToFind.Replace("@@profilePath", _user.profilePath)
            sTxtToFind = sTxtToFind.Replace("##profilePath", _user.profilePath)

            If _user.scriptPath = "" Then
                sTxtToFind = sTxtToFind.Replace("@@scriptPath ", _user.scriptPath)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##scriptPath")
            End If
            sTxtToFind = sTxtToFind.Replace("@@scriptPath", _user.scriptPath)
            sTxtToFind = sTxtToFind.Replace("##scriptPath", _user.scriptPath)

            If _user.homeDirectory = "" Then
                sTxtToFind = sTxtToFind.Replace("@@homeDirectory ", _user.homeDirectory)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##homeDirectory")
            End If
            sTxtToFind = sTxtToFind.Replace("@@homeDirectory", _user.homeDirectory)
            sTxtToFind = sTxtToFind.Replace("##homeDirectory", _user.homeDirectory)

            If _user.homeDrive = "" Then
                sTxtToFind = sTxtToFind.Replace("@@homeDrive ", _user.homeDrive)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##homeDrive")
            End If
            sTxtToFind = sTxtToFind.Replace("@@homeDrive", _user.homeDrive)
            sTxtToFind = sTxtToFind.Replace("##homeDrive", _user.homeDrive)

            ' Each search string carries its @@ or ## marker, so "@@homePhone" is not found inside
            ' "@@otherHomePhone". Order matters only where one whole placeholder begins with
            ' another, as for mail, st, l, info and the numbered xData names.
            If _user.homePhone = "" Then
                sTxtToFind = sTxtToFind.Replace("@@homePhone ", _user.homePhone)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##homePhone")
            End If
            sTxtToFind = sTxtToFind.Replace("@@homePhone", _user.homePhone)
            sTxtToFind = sTxtToFind.Replace("##homePhone", _user.homePhone)

            If _user.otherHomePhone = "" Then
                sTxtToFind = sTxtToFind.Replace("@@otherHomePhone ", _user.otherHomePhone)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##otherHomePhone")
            End If
            sTxtToFind = sTxtToFind.Replace("@@otherHomePhone", _user.otherHomePhone)
            sTxtToFind = sTxtToFind.Replace("##otherHomePhone", _user.otherHomePhone)

            If _user.pager = "" Then
                sTxtToFind = sTxtToFind.Replace("@@pager ", _user.pager)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##pager")
            End If
            sTxtToFind = sTxtToFind.Replace("@@pager", _user.pager)
            sTxtToFind = sTxtToFind.Replace("##pager", _user.pager)

            If _user.otherPager = "" Then
                sTxtToFind = sTxtToFind.Replace("@@otherPager ", _user.otherPager)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##otherPager")
            End If
            sTxtToFind = sTxtToFind.Replace("@@otherPager", _user.otherPager)
            sTxtToFind = sTxtToFind.Replace("##otherPager", _user.otherPager)

            If _user.mobile = "" Then
                sTxtToFind = sTxtToFind.Replace("@@mobile ", _user.mobile)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##mobile")
            End If
            sTxtToFind = sTxtToFind.Replace("@@mobile", _user.mobile)
            sTxtToFind = sTxtToFind.Replace("##mobile", _user.mobile)

            If _user.otherMobile = "" Then
                sTxtToFind = sTxtToFind.Replace("@@otherMobile ", _user.otherMobile)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##otherMobile")
            End If
            sTxtToFind = sTxtToFind.Replace("@@otherMobile", _user.otherMobile)
            sTxtToFind = sTxtToFind.Replace("##otherMobile", _user.otherMobile)

            If _user.FacsimileTelephoneNumber = "" Then
                sTxtToFind = sTxtToFind.Replace("@@facsimileTelephoneNumber ", _user.FacsimileTelephoneNumber)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##facsimileTelephoneNumber")
            End If
            sTxtToFind = sTxtToFind.Replace("@@facsimileTelephoneNumber", _user.FacsimileTelephoneNumber)
            sTxtToFind = sTxtToFind.Replace("##facsimileTelephoneNumber", _user.FacsimileTelephoneNumber)

            If _user.otherFacsimileTelephoneNumber = "" Then
                sTxtToFind = sTxtToFind.Replace("@@otherFacsimileTelephoneNumber ", _user.otherFacsimileTelephoneNumber)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##otherFacsimileTelephoneNumber")
            End If
            sTxtToFind = sTxtToFind.Replace("@@otherFacsimileTelephoneNumber", _user.otherFacsimileTelephoneNumber)
            sTxtToFind = sTxtToFind.Replace("##otherFacsimileTelephoneNumber", _user.otherFacsimileTelephoneNumber)

            If _user.ipPhone = "" Then
                sTxtToFind = sTxtToFind.Replace("@@ipPhone ", _user.ipPhone)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##ipPhone")
            End If
            sTxtToFind = sTxtToFind.Replace("@@ipPhone", _user.ipPhone)
            sTxtToFind = sTxtToFind.Replace("##ipPhone", _user.ipPhone)

            If _user.otherIpPhone = "" Then
                sTxtToFind = sTxtToFind.Replace("@@otherIpPhone ", _user.otherIpPhone)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##otherIpPhone")
            End If
            sTxtToFind = sTxtToFind.Replace("@@otherIpPhone", _user.otherIpPhone)
            sTxtToFind = sTxtToFind.Replace("##otherIpPhone", _user.otherIpPhone)

            ' VB string literals have no escape sequences. "\r\n" here is the four-character text
            ' backslash, r, backslash, n, which is turned into a real line break for the
            ' info_Enter placeholders. @@info and ##info get the raw value.
            Dim informationen As String = _user.info.Replace("\r\n", Environment.NewLine)


            ' With info empty, "@@info_Enter " and "@@info " go with their spaces and the ## lines
            ' of both are cut. informationen is then empty too, so the later replacements only
            ' clear leftovers. info must not be Nothing by this point, because Replace is called
            ' on it just before; otherwise the outer Catch returns the template unchanged.
            If _user.info = "" Then
                sTxtToFind = sTxtToFind.Replace("@@info_Enter ", informationen)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##info_Enter")
                sTxtToFind = sTxtToFind.Replace("@@info ", informationen)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##info")
            End If

            ' InfoArr must be Nothing or hold at least 10 entries (indexes 0 to 9). A shorter
            ' array makes the loop below throw, and the method then returns s unchanged. A Nothing
            ' array is created with 10 empty strings.
            If _user.InfoArr Is Nothing Then
                ' ReDim Preserve on a Nothing array creates a new array with indexes 0 to 9, all
                ' Nothing. The loop fills every slot with "", so the comparisons and Replace calls
                ' below work on strings. The new array stays in _user after the call.
                ReDim Preserve _user.InfoArr(9)
                For bIndex As Integer = 0 To 9
                    If _user.InfoArr(bIndex) Is Nothing Then _user.InfoArr(bIndex) = String.Empty
                Next
            End If
            ' The numbered info placeholders are filled before the plain @@info and ##info below.
            ' Otherwise "@@info03" would be read as "@@info" followed by "03".
            For bIndex As Integer = 9 To 0 Step -1
                ' Nothing entries are replaced by "" in the array itself, not in a copy.
                If _user.InfoArr(bIndex) Is Nothing Then _user.InfoArr(bIndex) = String.Empty
                ' Example for bIndex 3 with InfoArr(3) empty: "@@info03 " goes with its space and
                ' every line holding "##info03" is cut; with a value set, both forms receive it.
                ' The names are "info0" plus one digit, so only indexes 0 to 9 can be reached.
                ' Since they are all the same length, none is a prefix of another.
                If _user.InfoArr(bIndex) = "" Then
                    sTxtToFind = sTxtToFind.Replace("@@info0" & bIndex.ToString & " ", _user.InfoArr(bIndex))
                    sTxtToFind = ReplaceInTXT(sTxtToFind, "##info0" & bIndex.ToString)
                End If
                sTxtToFind = sTxtToFind.Replace("@@info0" & bIndex.ToString, _user.InfoArr(bIndex))
                sTxtToFind = sTxtToFind.Replace("##info0" & bIndex.ToString, _user.InfoArr(bIndex))
            Next
            ' info_Enter is filled before info for the same prefix reason.
            sTxtToFind = sTxtToFind.Replace("@@info_Enter", informationen)
            sTxtToFind = sTxtToFind.Replace("##info_Enter", informationen)
            ' The plain forms are filled last, after every longer name that begins with "info" has
            ' been consumed, so only the bare placeholders are left to match. They receive the
            ' stored text without the "\r\n" conversion that info_Enter gets.
            sTxtToFind = sTxtToFind.Replace("@@info", _user.info)
            sTxtToFind = sTxtToFind.Replace("##info", _user.info)
            If _user.title = "" Then
                sTxtToFind = sTxtToFind.Replace("@@title ", _user.title)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##title")
            End If
            sTxtToFind = sTxtToFind.Replace("@@title", _user.title)
            sTxtToFind = sTxtToFind.Replace("##title", _user.title)

            If _user.preferredLanguage = "" Then
                sTxtToFind = sTxtToFind.Replace("@@preferredLanguage ", _user.preferredLanguage)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##preferredLanguage")
            End If
            sTxtToFind = sTxtToFind.Replace("@@preferredLanguage", _user.preferredLanguage)
            sTxtToFind = sTxtToFind.Replace("##preferredLanguage", _user.preferredLanguage)

            If _user.department = "" Then
                sTxtToFind = sTxtToFind.Replace("@@department ", _user.department)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##department")
            End If
            sTxtToFind = sTxtToFind.Replace("@@department", _user.department)
            sTxtToFind = sTxtToFind.Replace("##department", _user.department)

            If _user.company = "" Then
                sTxtToFind = sTxtToFind.Replace("@@company ", _user.company)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##company")
            End If
            sTxtToFind = sTxtToFind.Replace("@@company", _user.company)
            sTxtToFind = sTxtToFind.Replace("##company", _user.company)

            If _user.manager = "" Then
                sTxtToFind = sTxtToFind.Replace("@@manager ", _user.manager)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##manager")
            End If
            sTxtToFind = sTxtToFind.Replace("@@manager", _user.manager)
            sTxtToFind = sTxtToFind.Replace("##manager", _user.manager)

            If _user.cn = "" Then
                sTxtToFind = sTxtToFind.Replace("@@cn ", _user.cn)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##cn")
            End If
            sTxtToFind = sTxtToFind.Replace("@@cn", _user.cn)
            sTxtToFind = sTxtToFind.Replace("##cn", _user.cn)

            If _user.DistinguishedName = "" Then
                sTxtToFind = sTxtToFind.Replace("@@distinguishedName ", _user.DistinguishedName)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##distinguishedName")
            End If
            sTxtToFind = sTxtToFind.Replace("@@distinguishedName", _user.DistinguishedName)
            sTxtToFind = sTxtToFind.Replace("##distinguishedName", _user.DistinguishedName)

            If _user.personalTitle = "" Then
                sTxtToFind = sTxtToFind.Replace("@@personalTitle ", _user.personalTitle)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##personalTitle")
            End If
            sTxtToFind = sTxtToFind.Replace("@@personalTitle", _user.personalTitle)
            sTxtToFind = sTxtToFind.Replace("##personalTitle", _user.personalTitle)

            If _user.extensionName = "" Then
                sTxtToFind = sTxtToFind.Replace("@@extensionName ", _user.extensionName)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##extensionName")
            End If
            sTxtToFind = sTxtToFind.Replace("@@extensionName", _user.extensionName)
            sTxtToFind = sTxtToFind.Replace("##extensionName", _user.extensionName)
            ' Default pattern when the settings give none: day 5 of month 3 prints as "05.03."
            ' followed by the four-digit year.
            Dim sFormator As String = cSettings.DateFormatString
            If String.IsNullOrEmpty(sFormator) = True Then
                sFormator = "dd.MM.yyyy"
            End If
            If _user.oofFrom = "" Then
                sTxtToFind = sTxtToFind.Replace("@@ooffrom ", _user.oofFrom)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##ooffrom")
            End If
            ' CDate parses the stored text with the current culture. If that fails, the error is
            ' logged and the stored text is inserted unformatted.
            Try
                If String.IsNullOrEmpty(_user.oofFrom) = True Then
                    sTxtToFind = sTxtToFind.Replace("@@ooffrom", _user.oofFrom)
                Else
                    sTxtToFind = sTxtToFind.Replace("@@ooffrom", Format(CDate(_user.oofFrom), sFormator))
                End If
            Catch ex As Exception
                Log.Error("Replace Date ooffrom in ReplaceTxtVariable" & ex.Message)
                sTxtToFind = sTxtToFind.Replace("@@ooffrom", _user.oofFrom)
            End Try

            ' The ## form has its own Try, so a failure while formatting @@ still lets ## be
            ' tried, and each failure is logged separately.
            Try
                If String.IsNullOrEmpty(_user.oofFrom) = True Then
                    sTxtToFind = sTxtToFind.Replace("##ooffrom", _user.oofFrom)
                Else
                    sTxtToFind = sTxtToFind.Replace("##ooffrom", Format(CDate(_user.oofFrom), sFormator))
                End If
            Catch ex As Exception
                Log.Error("Replace Date ooffrom in ReplaceTxtVariable" & ex.Message)
                sTxtToFind = sTxtToFind.Replace("##ooffrom", _user.oofFrom)
            End Try
            ' oofTo, oofAt and oofBack repeat the oofFrom steps with the same sFormator.
            If _user.oofTo = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofto ", _user.oofTo)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofto")
            End If
            Try

                If String.IsNullOrEmpty(_user.oofTo) = True Then
                    sTxtToFind = sTxtToFind.Replace("@@oofto", _user.oofTo)
                Else
                    sTxtToFind = sTxtToFind.Replace("@@oofto", Format(CDate(_user.oofTo), sFormator))
                End If
            Catch ex As Exception
                Log.Error("Replace Date oofto in ReplaceTxtVariable" & ex.Message)
                sTxtToFind = sTxtToFind.Replace("@@oofto", _user.oofTo)
            End Try
            Try
                If String.IsNullOrEmpty(_user.oofTo) = True Then
                    sTxtToFind = sTxtToFind.Replace("##oofto", _user.oofTo)
                Else
                    sTxtToFind = sTxtToFind.Replace("##oofto", Format(CDate(_user.oofTo), sFormator))
                End If
            Catch ex As Exception
                Log.Error("Replace Date oofto in ReplaceTxtVariable" & ex.Message)
                sTxtToFind = sTxtToFind.Replace("##oofto", _user.oofTo)
            End Try
            If _user.oofAt = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofat ", _user.oofAt)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofat")
            End If
            Try
                If String.IsNullOrEmpty(_user.oofAt) = True Then
                    sTxtToFind = sTxtToFind.Replace("@@oofat", _user.oofAt)
                Else
                    sTxtToFind = sTxtToFind.Replace("@@oofat", Format(CDate(_user.oofAt), sFormator))
                End If

            Catch ex As Exception
                Log.Error("Replace Date oofat in ReplaceTxtVariable" & ex.Message)
                sTxtToFind = sTxtToFind.Replace("@@oofat", _user.oofAt)
            End Try
            Try
                If String.IsNullOrEmpty(_user.oofAt) = True Then
                    sTxtToFind = sTxtToFind.Replace("##oofat", _user.oofAt)
                Else
                    sTxtToFind = sTxtToFind.Replace("##oofat", Format(CDate(_user.oofAt), sFormator))
                End If
            Catch ex As Exception
                Log.Error("Replace Date oofat in ReplaceTxtVariable" & ex.Message)
                sTxtToFind = sTxtToFind.Replace("##oofat", _user.oofAt)
            End Try
            If _user.oofBack = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofback ", _user.oofBack)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofback")
            End If
            Try
                If String.IsNullOrEmpty(_user.oofBack) = True Then
                    sTxtToFind = sTxtToFind.Replace("@@oofback", _user.oofBack)
                Else
                    sTxtToFind = sTxtToFind.Replace("@@oofback", Format(CDate(_user.oofBack), sFormator))
                End If
            Catch ex As Exception
                Log.Error("Replace Date oofback in ReplaceTxtVariable" & ex.Message)
                sTxtToFind = sTxtToFind.Replace("@@oofback", _user.oofBack)
            End Try
            Try
                If String.IsNullOrEmpty(_user.oofBack) = True Then
                    sTxtToFind = sTxtToFind.Replace("##oofback", _user.oofBack)
                Else
                    sTxtToFind = sTxtToFind.Replace("##oofback", Format(CDate(_user.oofBack), sFormator))
                End If
            Catch ex As Exception
                Log.Error("Replace Date oofback in ReplaceTxtVariable" & ex.Message)
                sTxtToFind = sTxtToFind.Replace("##oofback", _user.oofBack)
            End Try


            ' The time values are inserted as stored, without parsing or formatting, unlike the
            ' four dates above.
            If _user.oofTimeFrom = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofTimeFrom ", _user.oofTimeFrom)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofTimeFrom")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofTimeFrom", _user.oofTimeFrom)
            sTxtToFind = sTxtToFind.Replace("##oofTimeFrom", _user.oofTimeFrom)

            If _user.oofTimeTo = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofTimeTo ", _user.oofTimeTo)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofTimeTo")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofTimeTo", _user.oofTimeTo)
            sTxtToFind = sTxtToFind.Replace("##oofTimeTo", _user.oofTimeTo)

            ' Lines tagged ##oofNotTimeFrom are kept only when oofTimeFrom is empty. The tags
            ' themselves are removed in either case.
            If String.IsNullOrEmpty(_user.oofTimeFrom) = False Then
                sTxtToFind = sTxtToFind.Replace("@@oofNotTimeFrom ", String.Empty)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofNotTimeFrom")
            End If
            ' Example: with oofTimeFrom set, the line "All day ##oofNotTimeFrom" is cut out; with
            ' oofTimeFrom empty it stays as "All day ".
            sTxtToFind = sTxtToFind.Replace("@@oofNotTimeFrom", String.Empty)
            sTxtToFind = sTxtToFind.Replace("##oofNotTimeFrom", String.Empty)

            If String.IsNullOrEmpty(_user.oofTimeTo) = False Then
                sTxtToFind = sTxtToFind.Replace("@@oofNotTimeTo ", String.Empty)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofNotTimeTo")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofNotTimeTo", String.Empty)
            sTxtToFind = sTxtToFind.Replace("##oofNotTimeTo", String.Empty)


            ' Tokens such as "##oofformatfrom(MMMM yyyy)" carry their own date pattern and are
            ' resolved after the plain date placeholders.
            If sTxtToFind.IndexOf("oofformat") > -1 Then
                ' The plain date placeholders above cannot consume these tokens. After "##oof" or
                ' "@@oof", the plain names go on with "from", "to", "at" or "back", while the
                ' tokens go on with "format". The raw setting is passed, and the callee falls back
                ' to "dd.MM.yyyy" when it is empty.
                sTxtToFind = ReplaceFormattedTXTVariables([_user], sTxtToFind, cSettings.DateFormatString)
            End If

            ' The month and day-name tokens need a non-empty date. With oofFrom empty this block
            ' is skipped and a "FuncMonthEN(from" token stays in the output as typed. Filling
            ' "from" removes all "at" tokens, and filling "at" removes all "from" and "to" tokens.
            ' When both oofFrom and oofAt are set, the from block runs first and strips the at
            ' tokens, so the at block finds none.
            If sTxtToFind.IndexOf("FuncMonthEN(from") > -1 AndAlso String.IsNullOrEmpty(_user.oofFrom) = False Then
                ' A stored date that CDate cannot parse makes FuncMonthEN throw. Unlike the plain
                ' date placeholders, nothing here catches it, so the outer Catch returns the
                ' template with none of the replacements made.
                sTxtToFind = FuncMonthEN("from", sTxtToFind, _user.oofFrom)
                sTxtToFind = FuncMonthEN("at", sTxtToFind, "xx")
            End If
            If sTxtToFind.IndexOf("FuncMonthEN(to") > -1 AndAlso String.IsNullOrEmpty(_user.oofTo) = False Then
                ' Filling to removes no tokens of another range.
                sTxtToFind = FuncMonthEN("to", sTxtToFind, _user.oofTo)

            End If
            If sTxtToFind.IndexOf("FuncMonthEN(at") > -1 AndAlso String.IsNullOrEmpty(_user.oofAt) = False Then
                sTxtToFind = FuncMonthEN("at", sTxtToFind, _user.oofAt)
                sTxtToFind = FuncMonthEN("from", sTxtToFind, "xx")
                sTxtToFind = FuncMonthEN("to", sTxtToFind, "xx")
            End If
            If sTxtToFind.IndexOf("FuncMonthEN(back") > -1 AndAlso String.IsNullOrEmpty(_user.oofBack) = False Then
                ' back neither strips other tokens nor is stripped by them.
                sTxtToFind = FuncMonthEN("back", sTxtToFind, _user.oofBack)
            End If
            ' Same rules as for FuncMonthEN. Unlike the month functions, FuncFormat catches its
            ' own errors.
            If sTxtToFind.IndexOf("FuncFormat(from") > -1 AndAlso String.IsNullOrEmpty(_user.oofFrom) = False Then
                ' Since FuncFormat catches its own errors, a bad culture name or date leaves that
                ' range's remaining tokens in the text, and the rest of this method goes on.
                sTxtToFind = FuncFormat("from", sTxtToFind, _user.oofFrom)
                sTxtToFind = FuncFormat("at", sTxtToFind, "xx")
            End If
            If sTxtToFind.IndexOf("FuncFormat(to") > -1 AndAlso String.IsNullOrEmpty(_user.oofTo) = False Then
                sTxtToFind = FuncFormat("to", sTxtToFind, _user.oofTo)

            End If
            If sTxtToFind.IndexOf("FuncFormat(at") > -1 AndAlso String.IsNullOrEmpty(_user.oofAt) = False Then
                sTxtToFind = FuncFormat("at", sTxtToFind, _user.oofAt)
                sTxtToFind = FuncFormat("from", sTxtToFind, "xx")
                sTxtToFind = FuncFormat("to", sTxtToFind, "xx")
            End If
            If sTxtToFind.IndexOf("FuncFormat(back") > -1 AndAlso String.IsNullOrEmpty(_user.oofBack) = False Then
                sTxtToFind = FuncFormat("back", sTxtToFind, _user.oofBack)
            End If

            ' Same rules again for the German month names.
            If sTxtToFind.IndexOf("FuncMonthDE(from") > -1 AndAlso String.IsNullOrEmpty(_user.oofFrom) = False Then
                sTxtToFind = FuncMonthDE("from", sTxtToFind, _user.oofFrom)
                sTxtToFind = FuncMonthDE("at", sTxtToFind, "xx")

            End If
            If sTxtToFind.IndexOf("FuncMonthDE(to") > -1 AndAlso String.IsNullOrEmpty(_user.oofTo) = False Then
                sTxtToFind = FuncMonthDE("to", sTxtToFind, _user.oofTo)

            End If
            If sTxtToFind.IndexOf("FuncMonthDE(at") > -1 AndAlso String.IsNullOrEmpty(_user.oofAt) = False Then
                sTxtToFind = FuncMonthDE("at", sTxtToFind, _user.oofAt)
                sTxtToFind = FuncMonthDE("from", sTxtToFind, "xx")
                sTxtToFind = FuncMonthDE("to", sTxtToFind, "xx")
            End If
            If sTxtToFind.IndexOf("FuncMonthDE(back") > -1 AndAlso String.IsNullOrEmpty(_user.oofBack) = False Then
                sTxtToFind = FuncMonthDE("back", sTxtToFind, _user.oofBack)
            End If

            If _user.altgivenName = "" Then
                ' The oofforward placeholders are filled from the alt fields of _user with the
                ' same three steps. None of these five names begins with another.
                sTxtToFind = sTxtToFind.Replace("@@oofforwardgivenName ", _user.altgivenName)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardgivenName")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardgivenName", _user.altgivenName)
            sTxtToFind = sTxtToFind.Replace("##oofforwardgivenName", _user.altgivenName)

            If _user.altsn = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardsn ", _user.altsn)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardsn")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardsn", _user.altsn)
            sTxtToFind = sTxtToFind.Replace("##oofforwardsn", _user.altsn)

            If _user.altTitle = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardtitle ", _user.altTitle)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardtitle")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardtitle", _user.altTitle)
            sTxtToFind = sTxtToFind.Replace("##oofforwardtitle", _user.altTitle)

            If _user.altPhysicalDeliveryOfficeName = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardphysicaldeliveryofficename ", _user.altPhysicalDeliveryOfficeName)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardphysicaldeliveryofficename")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardphysicaldeliveryofficename", _user.altPhysicalDeliveryOfficeName)
            sTxtToFind = sTxtToFind.Replace("##oofforwardphysicaldeliveryofficename", _user.altPhysicalDeliveryOfficeName)

            If _user.altDisplayname = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwarddisplayName ", _user.altDisplayname)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwarddisplayName")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwarddisplayName", _user.altDisplayname)
            sTxtToFind = sTxtToFind.Replace("##oofforwarddisplayName", _user.altDisplayname)
            ' Same rule for AltRecipientmail: it must not be Nothing when LowerCaseMail is set.
            If cSettings.LowerCaseMail Then _user.AltRecipientmail = _user.AltRecipientmail.ToLower
            ' With no AltRecipient, lines tagged ##oofforwardusertrue are removed and
            ' ##oofforwarduserfalse tags are stripped, so those lines stay. With an AltRecipient
            ' it is the other way round. The true/false tags must be handled before the
            ' ##oofforwarduser lines are removed below, because that removal matches any line
            ' containing "##oofforwarduser", including the false lines.
            If _user.AltRecipient = "" Then
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardusertrue")
                sTxtToFind = sTxtToFind.Replace("##oofforwarduserfalse", "")
                ' "@@oofforwarduser " and the ##oofforwarduser lines are removed only in the empty
                ' case. The true and false tags are gone by then, so only lines with the plain tag
                ' are cut.
                sTxtToFind = sTxtToFind.Replace("@@oofforwarduser ", _user.AltRecipient)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwarduser")
            Else
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwarduserfalse")
                sTxtToFind = sTxtToFind.Replace("##oofforwardusertrue", "")

            End If

            ' With a recipient set, both forms show AltRecipient. With none, the remaining
            ' placeholders are removed, because an empty or Nothing replacement deletes the match.
            sTxtToFind = sTxtToFind.Replace("@@oofforwarduser", _user.AltRecipient)
            sTxtToFind = sTxtToFind.Replace("##oofforwarduser", _user.AltRecipient)


            ' AltRecipientmail was lowered above when the setting asks for it, so the empty check
            ' and the inserted text both see the lowered value.
            If _user.AltRecipientmail = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardmail ", _user.AltRecipientmail)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardmail")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardmail", _user.AltRecipientmail)
            sTxtToFind = sTxtToFind.Replace("##oofforwardmail", _user.AltRecipientmail)

            If _user.AltRecipienttelephoneNumber = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardtelephoneNumber ", _user.AltRecipienttelephoneNumber)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardtelephoneNumber")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardtelephoneNumber", _user.AltRecipienttelephoneNumber)
            sTxtToFind = sTxtToFind.Replace("##oofforwardtelephoneNumber", _user.AltRecipienttelephoneNumber)

            If _user.AltRecipientMobile = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardmobile ", _user.AltRecipientMobile)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardmobile")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardmobile", _user.AltRecipientMobile)
            sTxtToFind = sTxtToFind.Replace("##oofforwardmobile", _user.AltRecipientMobile)

            If _user.AltRecipientfacsimileTelephoneNumber = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardfacsimileTelephoneNumber ", _user.AltRecipientfacsimileTelephoneNumber)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardfacsimileTelephoneNumber")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardfacsimileTelephoneNumber", _user.AltRecipientfacsimileTelephoneNumber)
            sTxtToFind = sTxtToFind.Replace("##oofforwardfacsimileTelephoneNumber", _user.AltRecipientfacsimileTelephoneNumber)

            If _user.AltRecipienthomePhone = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardhomePhone ", _user.AltRecipienthomePhone)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardhomePhone")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardhomePhone", _user.AltRecipienthomePhone)
            sTxtToFind = sTxtToFind.Replace("##oofforwardhomePhone", _user.AltRecipienthomePhone)

            ' Same descending order as for xData: "oofforwardxData1" is a prefix of the names for
            ' 10 to 14.
            If _user(14) = "" Then
                ' The values come from the default property of _user for the numbers 14 down to 1,
                ' with the same three steps as the named fields.
                sTxtToFind = sTxtToFind.Replace("@@oofforwardxData14 ", _user(14))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardxData14")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData14", _user(14))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData14", _user(14))

            If _user(13) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardxData13 ", _user(13))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardxData13")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData13", _user(13))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData13", _user(13))

            If _user(12) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardxData12 ", _user(12))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardxData12")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData12", _user(12))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData12", _user(12))

            If _user(11) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardxData11 ", _user(11))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardxData11")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData11", _user(11))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData11", _user(11))

            If _user(10) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardxData10 ", _user(10))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardxData10")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData10", _user(10))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData10", _user(10))

            If _user(9) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardxData9 ", _user(9))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardxData9")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData9", _user(9))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData9", _user(9))

            If _user(8) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardxData8 ", _user(8))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardxData8")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData8", _user(8))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData8", _user(8))

            If _user(7) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardxData7 ", _user(7))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardxData7")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData7", _user(7))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData7", _user(7))

            If _user(6) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardxData6 ", _user(6))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardxData6")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData6", _user(6))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData6", _user(6))

            If _user(5) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardxData5 ", _user(5))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardxData5")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData5", _user(5))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData5", _user(5))

            If _user(4) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardxData4 ", _user(4))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardxData4")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData4", _user(4))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData4", _user(4))

            If _user(3) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardxData3 ", _user(3))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardxData3")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData3", _user(3))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData3", _user(3))

            If _user(2) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardxData2 ", _user(2))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardxData2")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData2", _user(2))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData2", _user(2))

            If _user(1) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardxData1 ", _user(1))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardxData1")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData1", _user(1))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData1", _user(1))

            ' The ornotol placeholder goes first because "##oofforwardornot" is a prefix of
            ' "##oofforwardornotol". Whether its line is removed depends on str_isMailForward
            ' being empty, while the text inserted is str_isMailForwardOL.
            If str_isMailForward = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardornotol ", str_isMailForwardOL)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardornotol")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardornotol", str_isMailForwardOL)
            sTxtToFind = sTxtToFind.Replace("##oofforwardornotol", str_isMailForwardOL)

            ' With str_isMailForward empty, lines tagged ##oofforwardfalse are removed and
            ' ##oofforwardtrue tags are stripped; otherwise the reverse. Lines holding
            ' ##oofforwardornot are removed too when it is empty.
            If str_isMailForward = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardornot ", str_isMailForward)
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardornot")
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardfalse")
                sTxtToFind = sTxtToFind.Replace("##oofforwardtrue", "")
            Else
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofforwardtrue")
                sTxtToFind = sTxtToFind.Replace("##oofforwardfalse", "")
            End If
            ' With str_isMailForward set, both forms show its text; with it empty they are
            ' removed.
            sTxtToFind = sTxtToFind.Replace("@@oofforwardornot", str_isMailForward)
            sTxtToFind = sTxtToFind.Replace("##oofforwardornot", str_isMailForward)

            ' For external recipients every line tagged ##oofinternal is removed and the
            ' ##oofexternal tags are stripped, so those lines remain; for internal recipients it
            ' is the reverse. One template can thus carry both texts.
            If MessageIsForExternal = True Then
                ' ReplaceInTXT cuts whole lines, while the surviving tags are only deleted and the
                ' rest of their line stays. Example for an external reader: "Hi colleague
                ' ##oofinternal" CRLF "Hello ##oofexternal" becomes "Hello ", as the first line is
                ' cut together with the break after it.
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofinternal")
                sTxtToFind = sTxtToFind.Replace("##oofexternal", "")
            Else
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##oofexternal")
                sTxtToFind = sTxtToFind.Replace("##oofinternal", "")
            End If

            ' The xData fields run from 15 down to 1 because "@@xData1" and "##xData1" are
            ' prefixes of the names for 10 to 15. If 1 ran first, it would split those longer
            ' placeholders, and removing "##xData1" lines would also take lines meant for 10 to
            ' 15. Indexes up to 15 are read, so xData needs at least 16 entries.
            If _user.xData(15) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@xData15 ", _user.xData(15))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##xData15")
            End If
            sTxtToFind = sTxtToFind.Replace("@@xData15", _user.xData(15))
            sTxtToFind = sTxtToFind.Replace("##xData15", _user.xData(15))

            If _user.xData(14) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@xData14 ", _user.xData(14))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##xData14")
            End If
            sTxtToFind = sTxtToFind.Replace("@@xData14", _user.xData(14))
            sTxtToFind = sTxtToFind.Replace("##xData14", _user.xData(14))

            If _user.xData(13) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@xData13 ", _user.xData(13))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##xData13")
            End If
            sTxtToFind = sTxtToFind.Replace("@@xData13", _user.xData(13))
            sTxtToFind = sTxtToFind.Replace("##xData13", _user.xData(13))

            If _user.xData(12) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@xData12 ", _user.xData(12))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##xData12")
            End If
            sTxtToFind = sTxtToFind.Replace("@@xData12", _user.xData(12))
            sTxtToFind = sTxtToFind.Replace("##xData12", _user.xData(12))

            If _user.xData(11) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@xData11 ", _user.xData(11))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##xData11")
            End If
            sTxtToFind = sTxtToFind.Replace("@@xData11", _user.xData(11))
            sTxtToFind = sTxtToFind.Replace("##xData11", _user.xData(11))

            If _user.xData(10) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@xData10 ", _user.xData(10))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##xData10")
            End If
            sTxtToFind = sTxtToFind.Replace("@@xData10", _user.xData(10))
            sTxtToFind = sTxtToFind.Replace("##xData10", _user.xData(10))

            If _user.xData(9) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@xData9 ", _user.xData(9))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##xData9")
            End If
            sTxtToFind = sTxtToFind.Replace("@@xData9", _user.xData(9))
            sTxtToFind = sTxtToFind.Replace("##xData9", _user.xData(9))

            If _user.xData(8) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@xData8 ", _user.xData(8))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##xData8")
            End If
            sTxtToFind = sTxtToFind.Replace("@@xData8", _user.xData(8))
            sTxtToFind = sTxtToFind.Replace("##xData8", _user.xData(8))

            If _user.xData(7) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@xData7 ", _user.xData(7))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##xData7")
            End If
            sTxtToFind = sTxtToFind.Replace("@@xData7", _user.xData(7))
            sTxtToFind = sTxtToFind.Replace("##xData7", _user.xData(7))

            If _user.xData(6) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@xData6 ", _user.xData(6))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##xData6")
            End If
            sTxtToFind = sTxtToFind.Replace("@@xData6", _user.xData(6))
            sTxtToFind = sTxtToFind.Replace("##xData6", _user.xData(6))

            If _user.xData(5) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@xData5 ", _user.xData(5))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##xData5")
            End If
            sTxtToFind = sTxtToFind.Replace("@@xData5", _user.xData(5))
            sTxtToFind = sTxtToFind.Replace("##xData5", _user.xData(5))

            If _user.xData(4) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@xData4 ", _user.xData(4))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##xData4")
            End If
            sTxtToFind = sTxtToFind.Replace("@@xData4", _user.xData(4))
            sTxtToFind = sTxtToFind.Replace("##xData4", _user.xData(4))

            If _user.xData(3) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@xData3 ", _user.xData(3))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##xData3")
            End If
            sTxtToFind = sTxtToFind.Replace("@@xData3", _user.xData(3))
            sTxtToFind = sTxtToFind.Replace("##xData3", _user.xData(3))

            If _user.xData(2) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@xData2 ", _user.xData(2))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##xData2")
            End If
            sTxtToFind = sTxtToFind.Replace("@@xData2", _user.xData(2))
            sTxtToFind = sTxtToFind.Replace("##xData2", _user.xData(2))

            ' xData(1) comes last, when every longer xData name is gone, so "##xData1" now matches
            ' only its own lines.
            If _user.xData(1) = "" Then
                sTxtToFind = sTxtToFind.Replace("@@xData1 ", _user.xData(1))
                sTxtToFind = ReplaceInTXT(sTxtToFind, "##xData1")
            End If
            sTxtToFind = sTxtToFind.Replace("@@xData1", _user.xData(1))
            sTxtToFind = sTxtToFind.Replace("##xData1", _user.xData(1))

            ' When Demoversion is set, a fixed German and English notice is appended after a blank
            ' line.
            If Demoversion Then
                Dim clone As String = String.Empty
                clone = "Diese Abwesenheit wurde durch Out-of-Office Manager erstellt, Bestellung und weitere Informationen unter: https://www.absence-manager.example"
                clone = clone & Environment.NewLine & "This absence was created by Out-of-Office Manager. Enter license key to remove this message. More information: https://www.absence-manager.example"
                ' The notice follows two line breaks, which leaves one empty line after the reply.
                ' It is added after every placeholder step, so nothing in it is ever replaced.
                sTxtToFind = sTxtToFind & Environment.NewLine & Environment.NewLine & clone
            End If


            Return sTxtToFind
        Catch ex2 As Exception
            ' Logs the login and the full template text, then returns the template unchanged.
            Log.Error("ReplaceInTXTVariable " & [_user].Login & " --- " & s)
            Return s
        End Try


    End Function
    ''' <summary>
    ''' Removes every line that contains str_Var, where lines end in CRLF. Each pass cuts from the
    ''' CRLF before the first match up to, but not including, the CRLF after it, so one break
    ''' remains between the neighbouring lines. Example: "A" CRLF "B ##x C" CRLF "D" with str_Var
    ''' "##x" becomes "A" CRLF "D". A bare LF is not taken as a line end. The loop repeats until no
    ''' match is left, so a marker that occurs on several lines removes all of them.
    ''' </summary>
    Private Function ReplaceInTXT(ByVal str_Source As String, ByVal str_Var As String) As String
        Try
            ' The loop ends because each pass cuts from the token to the end of its line, token
            ' included, so at least one match goes per pass. An error stops it and returns the
            ' text in its current state.
            While InStr(str_Source, str_Var) > 0
                Dim p1, p2 As Integer
                p1 = InStr(str_Source, str_Var) - 1
                p2 = 0
                ' InStr needs a 1-based start of at least 1. p1 is a 0-based index; used as a
                ' 1-based start it points one character before the token. It is 0 when the token
                ' opens the text, which is why that case has its own call.
                If p1 = 0 Then
                    p2 = InStr(1, str_Source, vbCrLf)
                Else
                    ' In the summary example p1 is 5, and InStr from 5 finds the CRLF after the
                    ' token at 11, so p2 = 11.
                    p2 = InStr(p1, str_Source, vbCrLf)
                End If
                ' No CRLF after the token: the line runs to the end of the text.
                If p2 = 0 Then p2 = Len(str_Source) + 1
                Dim z As String
                z = str_Source
                ' str_Source briefly holds only the text before the token, for the reverse search.
                ' The joined result then overwrites it.
                str_Source = Left(z, p1)
                Dim p3 As Integer
                ' Searching the reversed prefix for LF followed by CR finds the last CRLF before
                ' the token. p3 counts from the end of the prefix, so p3 = 1 means the prefix ends
                ' in CRLF.
                p3 = InStr(StrReverse(str_Source), vbLf & vbCr)

                ' No CRLF before the token means it is on the first line. Everything up to and
                ' including the CRLF after it is dropped: p2 is the CR, and p2 + 2 skips both
                ' characters. Example: "##x A" CRLF "B" becomes "B".
                If p3 = 0 Then
                    str_Source = Mid(z, p2 + 2)
                Else
                    ' Moves p1 back past the preceding CRLF, so p1 - p3 - 1 is the length of the
                    ' text before that break. In the example above, p1 = 5 and p3 = 3 give 1. Left
                    ' keeps "A", and Mid from the CR at position 11 keeps CRLF "D".
                    p1 = p1 - p3 - 1
                    str_Source = Left(z, p1) & Mid(z, p2)
                End If
            End While
            Return str_Source
        Catch ex As Exception
            Return str_Source
        End Try
    End Function
  

    ''' <summary>
    ''' HTML counterpart of ReplaceTxTVariable, with the same placeholder rules, order and failure
    ''' behaviour. Empty ## lines are removed by ReplaceInHTM, which bounds a line by &lt;br&gt; and
    ''' &lt;hr&gt;. Once anything has been removed, every &lt;br&gt; in the result is written as
    ''' &lt;br /&gt;.
    ''' </summary>
    Public Function ReplaceHTMVariable(ByVal [_user] As OofUser, ByVal s As String, ByVal MessageIsForExternal As Boolean, cSettings As Settings) As String
        Try
            Dim sTxtToFind As String = s
            If String.IsNullOrEmpty(sTxtToFind) Then
                Return String.Empty
            End If
            ' Same empty-value rule as in the text version: "@@name " goes with its space, and the
            ' ## line goes whole.
            If _user.givenName = "" Then sTxtToFind = sTxtToFind.Replace("@@givenName ", _user.givenName) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##givenName")
            sTxtToFind = sTxtToFind.Replace("@@givenName", _user.givenName)
            sTxtToFind = sTxtToFind.Replace("##givenName", _user.givenName)

            If _user.initials = "" Then sTxtToFind = sTxtToFind.Replace("@@initials ", _user.initials) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##initials")
            sTxtToFind = sTxtToFind.Replace("@@initials", _user.initials)
            sTxtToFind = sTxtToFind.Replace("##initials", _user.initials)

            If _user.sn = "" Then sTxtToFind = sTxtToFind.Replace("@@sn ", _user.sn) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##sn")
            sTxtToFind = sTxtToFind.Replace("@@sn", _user.sn)
            sTxtToFind = sTxtToFind.Replace("##sn", _user.sn)

            If _user.personalInfo = "" Then sTxtToFind = sTxtToFind.Replace("@@personalInfo ", _user.personalInfo) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##personalInfo")
            sTxtToFind = sTxtToFind.Replace("@@personalInfo", _user.personalInfo)
            sTxtToFind = sTxtToFind.Replace("##personalInfo", _user.personalInfo)

            If _user.DisplayName = "" Then sTxtToFind = sTxtToFind.Replace("@@displayName ", _user.DisplayName) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##displayName")
            sTxtToFind = sTxtToFind.Replace("@@displayName", _user.DisplayName)
            sTxtToFind = sTxtToFind.Replace("##displayName", _user.DisplayName)

            If _user.Description = "" Then sTxtToFind = sTxtToFind.Replace("@@description ", _user.Description) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##description")
            sTxtToFind = sTxtToFind.Replace("@@description", _user.Description)
            sTxtToFind = sTxtToFind.Replace("##description", _user.Description)

            If _user.PhysicalDeliveryOfficeName = "" Then sTxtToFind = sTxtToFind.Replace("@@PhysicalDeliveryOfficeName ", _user.PhysicalDeliveryOfficeName) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##PhysicalDeliveryOfficeName")
            sTxtToFind = sTxtToFind.Replace("@@PhysicalDeliveryOfficeName", _user.PhysicalDeliveryOfficeName)
            sTxtToFind = sTxtToFind.Replace("##PhysicalDeliveryOfficeName", _user.PhysicalDeliveryOfficeName)

            If _user.TelephoneNumber = "" Then sTxtToFind = sTxtToFind.Replace("@@telephoneNumber ", _user.TelephoneNumber) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##telephoneNumber")
            sTxtToFind = sTxtToFind.Replace("@@telephoneNumber", _user.TelephoneNumber)
            sTxtToFind = sTxtToFind.Replace("##telephoneNumber", _user.TelephoneNumber)

            If _user.otherTelephone = "" Then sTxtToFind = sTxtToFind.Replace("@@otherTelephone ", _user.otherTelephone) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##otherTelephone")
            sTxtToFind = sTxtToFind.Replace("@@otherTelephone", _user.otherTelephone)
            sTxtToFind = sTxtToFind.Replace("##otherTelephone", _user.otherTelephone)

            If _user.MailNickName = "" Then sTxtToFind = sTxtToFind.Replace("@@mailNickname ", _user.MailNickName) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##mailNickname")
            sTxtToFind = sTxtToFind.Replace("@@mailNickname", _user.MailNickName)
            sTxtToFind = sTxtToFind.Replace("##mailNickname", _user.MailNickName)
            ' With LowerCaseMail set, Mail must not be Nothing, or the outer Catch returns s
            ' unchanged.
            If cSettings.LowerCaseMail Then _user.Mail = _user.Mail.ToLower
            If _user.Mail = "" Then sTxtToFind = sTxtToFind.Replace("@@mail ", _user.Mail) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##mail")
            sTxtToFind = sTxtToFind.Replace("@@mail", _user.Mail)
            sTxtToFind = sTxtToFind.Replace("##mail", _user.Mail)

            If _user.wWWHomepage = "" Then sTxtToFind = sTxtToFind.Replace("@@wWWHomepage ", _user.wWWHomepage) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##wWWHomepage")
            sTxtToFind = sTxtToFind.Replace("@@wWWHomepage", _user.wWWHomepage)
            sTxtToFind = sTxtToFind.Replace("##wWWHomepage", _user.wWWHomepage)

            If _user.url = "" Then sTxtToFind = sTxtToFind.Replace("@@url ", _user.url) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##url")
            sTxtToFind = sTxtToFind.Replace("@@url", _user.url)
            sTxtToFind = sTxtToFind.Replace("##url", _user.url)

            If _user.streetAdress = "" Then sTxtToFind = sTxtToFind.Replace("@@streetAdress ", _user.streetAdress) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##streetAdress")
            ' Line breaks in the street address become <br> so they show in HTML. The empty check
            ' above uses the raw value.
            Dim replstreetadress As String = _user.streetAdress
            ' Environment.NewLine is CRLF on Windows, so an address "A" CRLF "B" goes in as
            ' "A<br>B". No other field gets this conversion, and the text version inserts the
            ' address unchanged.
            replstreetadress = replstreetadress.Replace(System.Environment.NewLine, "<br>")

            sTxtToFind = sTxtToFind.Replace("@@streetAdress", replstreetadress)
            sTxtToFind = sTxtToFind.Replace("##streetAdress", replstreetadress)

            If _user.postOfficeBox = "" Then sTxtToFind = sTxtToFind.Replace("@@postOfficeBox ", _user.postOfficeBox) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##postOfficeBox")
            sTxtToFind = sTxtToFind.Replace("@@postOfficeBox", _user.postOfficeBox)
            sTxtToFind = sTxtToFind.Replace("##postOfficeBox", _user.postOfficeBox)

            ' logonWorkstations runs before l, whose placeholders are its prefixes.
            If _user.logonWorkstations = "" Then sTxtToFind = sTxtToFind.Replace("@@logonWorkstations ", _user.logonWorkstations) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##logonWorkstations")
            sTxtToFind = sTxtToFind.Replace("@@logonWorkstations", _user.logonWorkstations)
            sTxtToFind = sTxtToFind.Replace("##logonWorkstations", _user.logonWorkstations)

            If _user.l = "" Then sTxtToFind = sTxtToFind.Replace("@@l ", _user.l) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##l")
            sTxtToFind = sTxtToFind.Replace("@@l", _user.l)
            sTxtToFind = sTxtToFind.Replace("##l", _user.l)


            If _user.st = "" Then sTxtToFind = sTxtToFind.Replace("@@st ", _user.st) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##st")
            sTxtToFind = sTxtToFind.Replace("@@st", _user.st)
            sTxtToFind = sTxtToFind.Replace("##st", _user.st)

            If _user.postalCode = "" Then sTxtToFind = sTxtToFind.Replace("@@postalCode ", _user.postalCode) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##postalCode")
            sTxtToFind = sTxtToFind.Replace("@@postalCode", _user.postalCode)
            sTxtToFind = sTxtToFind.Replace("##postalCode", _user.postalCode)

            If _user.CO = "" Then sTxtToFind = sTxtToFind.Replace("@@CO ", _user.CO) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##CO")
            sTxtToFind = sTxtToFind.Replace("@@CO", _user.CO)
            sTxtToFind = sTxtToFind.Replace("##CO", _user.CO)

            If _user.UserPrincipalName = "" Then sTxtToFind = sTxtToFind.Replace("@@UserPrincipalName ", _user.UserPrincipalName) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##UserPrincipalName")
            sTxtToFind = sTxtToFind.Replace("@@UserPrincipalName", _user.UserPrincipalName)
            sTxtToFind = sTxtToFind.Replace("##UserPrincipalName", _user.UserPrincipalName)

            If _user.Login = "" Then sTxtToFind = sTxtToFind.Replace("@@sAMAccountName ", _user.Login) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##sAMAccountName")
            sTxtToFind = sTxtToFind.Replace("@@sAMAccountName", _user.Login)
            sTxtToFind = sTxtToFind.Replace("##sAMAccountName", _user.Login)

            If _user.profilePath = "" Then sTxtToFind = sTxtToFind.Replace("@@profilePath ", _user.profilePath) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##profilePath")
            sTxtToFind = sTxtToFind.Replace("@@profilePath", _user.profilePath)
            sTxtToFind = sTxtToFind.Replace("##profilePath", _user.profilePath)

            If _user.scriptPath = "" Then sTxtToFind = sTxtToFind.Replace("@@scriptPath ", _user.scriptPath) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##scriptPath")
            sTxtToFind = sTxtToFind.Replace("@@scriptPath", _user.scriptPath)
            sTxtToFind = sTxtToFind.Replace("##scriptPath", _user.scriptPath)

            If _user.homeDirectory = "" Then sTxtToFind = sTxtToFind.Replace("@@homeDirectory ", _user.homeDirectory) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##homeDirectory")
            sTxtToFind = sTxtToFind.Replace("@@homeDirectory", _user.homeDirectory)
            sTxtToFind = sTxtToFind.Replace("##homeDirectory", _user.homeDirectory)

            If _user.homeDrive = "" Then sTxtToFind = sTxtToFind.Replace("@@homeDrive ", _user.homeDrive) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##homeDrive")
            sTxtToFind = sTxtToFind.Replace("@@homeDrive", _user.homeDrive)
            sTxtToFind = sTxtToFind.Replace("##homeDrive", _user.homeDrive)

            If _user.homePhone = "" Then sTxtToFind = sTxtToFind.Replace("@@homePhone ", _user.homePhone) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##homePhone")
            sTxtToFind = sTxtToFind.Replace("@@homePhone", _user.homePhone)
            sTxtToFind = sTxtToFind.Replace("##homePhone", _user.homePhone)

            If _user.otherHomePhone = "" Then sTxtToFind = sTxtToFind.Replace("@@otherHomePhone ", _user.otherHomePhone) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##otherHomePhone")
            sTxtToFind = sTxtToFind.Replace("@@otherHomePhone", _user.otherHomePhone)
            sTxtToFind = sTxtToFind.Replace("##otherHomePhone", _user.otherHomePhone)

            If _user.pager = "" Then sTxtToFind = sTxtToFind.Replace("@@pager ", _user.pager) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##pager")
            sTxtToFind = sTxtToFind.Replace("@@pager", _user.pager)
            sTxtToFind = sTxtToFind.Replace("##pager", _user.pager)

            If _user.otherPager = "" Then sTxtToFind = sTxtToFind.Replace("@@otherPager ", _user.otherPager) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##otherPager")
            sTxtToFind = sTxtToFind.Replace("@@otherPager", _user.otherPager)
            sTxtToFind = sTxtToFind.Replace("##otherPager", _user.otherPager)

            If _user.mobile = "" Then sTxtToFind = sTxtToFind.Replace("@@mobile ", _user.mobile) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##mobile")
            sTxtToFind = sTxtToFind.Replace("@@mobile", _user.mobile)
            sTxtToFind = sTxtToFind.Replace("##mobile", _user.mobile)

            If _user.otherMobile = "" Then sTxtToFind = sTxtToFind.Replace("@@otherMobile ", _user.otherMobile) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##otherMobile")
            sTxtToFind = sTxtToFind.Replace("@@otherMobile", _user.otherMobile)
            sTxtToFind = sTxtToFind.Replace("##otherMobile", _user.otherMobile)

            If _user.FacsimileTelephoneNumber = "" Then sTxtToFind = sTxtToFind.Replace("@@facsimileTelephoneNumber ", _user.FacsimileTelephoneNumber) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##facsimileTelephoneNumber")
            sTxtToFind = sTxtToFind.Replace("@@facsimileTelephoneNumber", _user.FacsimileTelephoneNumber)
            sTxtToFind = sTxtToFind.Replace("##facsimileTelephoneNumber", _user.FacsimileTelephoneNumber)

            If _user.otherFacsimileTelephoneNumber = "" Then sTxtToFind = sTxtToFind.Replace("@@otherFacsimileTelephoneNumber ", _user.otherFacsimileTelephoneNumber) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##otherFacsimileTelephoneNumber")
            sTxtToFind = sTxtToFind.Replace("@@otherFacsimileTelephoneNumber", _user.otherFacsimileTelephoneNumber)
            sTxtToFind = sTxtToFind.Replace("##otherFacsimileTelephoneNumber", _user.otherFacsimileTelephoneNumber)

            If _user.ipPhone = "" Then sTxtToFind = sTxtToFind.Replace("@@ipPhone ", _user.ipPhone) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##ipPhone")
            sTxtToFind = sTxtToFind.Replace("@@ipPhone", _user.ipPhone)
            sTxtToFind = sTxtToFind.Replace("##ipPhone", _user.ipPhone)

            If _user.otherIpPhone = "" Then sTxtToFind = sTxtToFind.Replace("@@otherIpPhone ", _user.otherIpPhone) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##otherIpPhone")
            sTxtToFind = sTxtToFind.Replace("@@otherIpPhone", _user.otherIpPhone)
            sTxtToFind = sTxtToFind.Replace("##otherIpPhone", _user.otherIpPhone)

            ' All four steps on this line belong to the If. With info empty, both the info_Enter
            ' and the plain info forms are cleared and their ## lines cut.
            If _user.info = "" Then sTxtToFind = sTxtToFind.Replace("@@info_Enter ", _user.info) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##info_Enter") : sTxtToFind = sTxtToFind.Replace("@@info ", _user.info) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##info")

            ' InfoArr must be Nothing or hold at least 10 entries; a shorter array makes the loop
            ' throw and s is returned unchanged.
            If _user.InfoArr Is Nothing Then
                ReDim Preserve _user.InfoArr(9)
                For bIndex As Integer = 0 To 9
                    If _user.InfoArr(bIndex) Is Nothing Then
                        _user.InfoArr(bIndex) = String.Empty
                    End If
                Next

                
            End If
            For bIndex As Integer = 9 To 0 Step -1
                If _user.InfoArr(bIndex) Is Nothing Then
                    _user.InfoArr(bIndex) = String.Empty
                End If
                ' Same per-index rule as in the text version, with ReplaceInHTM cutting the HTML
                ' line.
                If _user.InfoArr(bIndex) = "" Then
                    sTxtToFind = sTxtToFind.Replace("@@info0" & bIndex.ToString & " ", _user.InfoArr(bIndex))
                    sTxtToFind = ReplaceInHTM(sTxtToFind, "##info0" & bIndex.ToString)
                End If
                sTxtToFind = sTxtToFind.Replace("@@info0" & bIndex.ToString, _user.InfoArr(bIndex))
                sTxtToFind = sTxtToFind.Replace("##info0" & bIndex.ToString, _user.InfoArr(bIndex))


            Next
            Dim informationen As String = _user.info.Replace(System.Environment.NewLine, "<br>")
            ' Only the literal four-character text "\r\n" becomes <br> for info_Enter. @@info and
            ' ##info get the raw value.
            informationen = _user.info.Replace("\r\n", "<br>")

            sTxtToFind = sTxtToFind.Replace("@@info_Enter", informationen)
            sTxtToFind = sTxtToFind.Replace("##info_Enter", informationen)
            sTxtToFind = sTxtToFind.Replace("@@info", _user.info)
            sTxtToFind = sTxtToFind.Replace("##info", _user.info)

            If _user.title = "" Then sTxtToFind = sTxtToFind.Replace("@@title ", _user.title) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##title")
            sTxtToFind = sTxtToFind.Replace("@@title", _user.title)
            sTxtToFind = sTxtToFind.Replace("##title", _user.title)

            If _user.preferredLanguage = "" Then sTxtToFind = sTxtToFind.Replace("@@preferredLanguage ", _user.preferredLanguage) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##preferredLanguage")
            sTxtToFind = sTxtToFind.Replace("@@preferredLanguage", _user.preferredLanguage)
            sTxtToFind = sTxtToFind.Replace("##preferredLanguage", _user.preferredLanguage)

            If _user.department = "" Then sTxtToFind = sTxtToFind.Replace("@@department ", _user.department) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##department")
            sTxtToFind = sTxtToFind.Replace("@@department", _user.department)
            sTxtToFind = sTxtToFind.Replace("##department", _user.department)

            If _user.company = "" Then sTxtToFind = sTxtToFind.Replace("@@company ", _user.company) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##company")
            sTxtToFind = sTxtToFind.Replace("@@company", _user.company)
            sTxtToFind = sTxtToFind.Replace("##company", _user.company)

            If _user.manager = "" Then sTxtToFind = sTxtToFind.Replace("@@manager ", _user.manager) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##manager")
            sTxtToFind = sTxtToFind.Replace("@@manager", _user.manager)
            sTxtToFind = sTxtToFind.Replace("##manager", _user.manager)

            If _user.cn = "" Then sTxtToFind = sTxtToFind.Replace("@@cn ", _user.cn) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##cn")
            sTxtToFind = sTxtToFind.Replace("@@cn", _user.cn)
            sTxtToFind = sTxtToFind.Replace("##cn", _user.cn)

            If _user.DistinguishedName = "" Then sTxtToFind = sTxtToFind.Replace("@@distinguishedName ", _user.DistinguishedName) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##distinguishedName")
            sTxtToFind = sTxtToFind.Replace("@@distinguishedName", _user.DistinguishedName)
            sTxtToFind = sTxtToFind.Replace("##distinguishedName", _user.DistinguishedName)

            If _user.personalTitle = "" Then sTxtToFind = sTxtToFind.Replace("@@personalTitle ", _user.personalTitle) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##personalTitle")
            sTxtToFind = sTxtToFind.Replace("@@personalTitle", _user.personalTitle)
            sTxtToFind = sTxtToFind.Replace("##personalTitle", _user.personalTitle)

            If _user.extensionName = "" Then sTxtToFind = sTxtToFind.Replace("@@extensionName ", _user.extensionName) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##extensionName")
            sTxtToFind = sTxtToFind.Replace("@@extensionName", _user.extensionName)
            sTxtToFind = sTxtToFind.Replace("##extensionName", _user.extensionName)

            Dim sFormator As String = cSettings.DateFormatString
            If String.IsNullOrEmpty(sFormator) = True Then
                sFormator = "dd.MM.yyyy"
            End If
            ' The date steps follow the text version: the settings pattern or "dd.MM.yyyy", and on
            ' a parse failure a log entry and the stored text.
            If _user.oofFrom = "" Then sTxtToFind = sTxtToFind.Replace("@@ooffrom ", _user.oofFrom) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##ooffrom")
            Try
                If String.IsNullOrEmpty(_user.oofFrom) = True Then
                    sTxtToFind = sTxtToFind.Replace("@@ooffrom", _user.oofFrom)
                Else
                    sTxtToFind = sTxtToFind.Replace("@@ooffrom", Format(CDate(_user.oofFrom), sFormator))
                End If
            Catch ex As Exception
                Log.Error("Replace Date ooffrom in ReplaceHTMVariable" & ex.Message)
                sTxtToFind = sTxtToFind.Replace("@@ooffrom", _user.oofFrom)
            End Try

            Try
                If String.IsNullOrEmpty(_user.oofFrom) = True Then
                    sTxtToFind = sTxtToFind.Replace("##ooffrom", _user.oofFrom)
                Else
                    sTxtToFind = sTxtToFind.Replace("##ooffrom", Format(CDate(_user.oofFrom), sFormator))
                End If
            Catch ex As Exception
                Log.Error("Replace Date ooffrom in ReplaceHTMVariable" & ex.Message)
                sTxtToFind = sTxtToFind.Replace("##ooffrom", _user.oofFrom)
            End Try
            If _user.oofTo = "" Then sTxtToFind = sTxtToFind.Replace("@@oofto ", _user.oofTo) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofto")
            Try

                If String.IsNullOrEmpty(_user.oofTo) = True Then
                    sTxtToFind = sTxtToFind.Replace("@@oofto", _user.oofTo)
                Else
                    sTxtToFind = sTxtToFind.Replace("@@oofto", Format(CDate(_user.oofTo), sFormator))
                End If
            Catch ex As Exception
                Log.Error("Replace Date oofto in ReplaceHTMVariable" & ex.Message)
                sTxtToFind = sTxtToFind.Replace("@@oofto", _user.oofTo)
            End Try
            Try

                If String.IsNullOrEmpty(_user.oofTo) = True Then
                    sTxtToFind = sTxtToFind.Replace("##oofto", _user.oofTo)
                Else
                    sTxtToFind = sTxtToFind.Replace("##oofto", Format(CDate(_user.oofTo), sFormator))
                End If
            Catch ex As Exception
                Log.Error("Replace Date oofto in ReplaceHTMVariable" & ex.Message)
                sTxtToFind = sTxtToFind.Replace("##oofto", _user.oofTo)
            End Try
            If _user.oofAt = "" Then sTxtToFind = sTxtToFind.Replace("@@oofat ", _user.oofAt) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofat")
            Try
                If String.IsNullOrEmpty(_user.oofAt) = True Then
                    sTxtToFind = sTxtToFind.Replace("@@oofat", _user.oofAt)
                Else
                    sTxtToFind = sTxtToFind.Replace("@@oofat", Format(CDate(_user.oofAt), sFormator))
                End If
            Catch ex As Exception
                Log.Error("Replace Date oofat in ReplaceHTMVariable" & ex.Message)
                sTxtToFind = sTxtToFind.Replace("@@oofat", _user.oofAt)
            End Try
            Try
                If String.IsNullOrEmpty(_user.oofAt) = True Then
                    sTxtToFind = sTxtToFind.Replace("##oofat", _user.oofAt)
                Else
                    sTxtToFind = sTxtToFind.Replace("##oofat", Format(CDate(_user.oofAt), sFormator))
                End If
            Catch ex As Exception
                Log.Error("Replace Date oofat in ReplaceHTMVariable" & ex.Message)
                sTxtToFind = sTxtToFind.Replace("##oofat", _user.oofAt)
            End Try
            If _user.oofBack = "" Then sTxtToFind = sTxtToFind.Replace("@@oofback ", _user.oofBack) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofback")
            Try
                If String.IsNullOrEmpty(_user.oofBack) = True Then
                    sTxtToFind = sTxtToFind.Replace("@@oofback", _user.oofBack)
                Else
                    sTxtToFind = sTxtToFind.Replace("@@oofback", Format(CDate(_user.oofBack), sFormator))
                End If
            Catch ex As Exception
                Log.Error("Replace Date oofback in ReplaceHTMVariable" & ex.Message)
                sTxtToFind = sTxtToFind.Replace("@@oofback", _user.oofBack)
            End Try
            Try
                If String.IsNullOrEmpty(_user.oofBack) = True Then
                    sTxtToFind = sTxtToFind.Replace("##oofback", _user.oofBack)
                Else
                    sTxtToFind = sTxtToFind.Replace("##oofback", Format(CDate(_user.oofBack), sFormator))
                End If
            Catch ex As Exception
                Log.Error("Replace Date oofback in ReplaceHTMVariable" & ex.Message)
                sTxtToFind = sTxtToFind.Replace("##oofback", _user.oofBack)
            End Try

            ' The time and not-time steps below match the text version one for one, with
            ' ReplaceInHTM in place of ReplaceInTXT.
            If _user.oofTimeFrom = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofTimeFrom ", _user.oofTimeFrom)
                sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofTimeFrom")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofTimeFrom", _user.oofTimeFrom)
            sTxtToFind = sTxtToFind.Replace("##oofTimeFrom", _user.oofTimeFrom)

            If _user.oofTimeTo = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofTimeTo ", _user.oofTimeTo)
                sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofTimeTo")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofTimeTo", _user.oofTimeTo)
            sTxtToFind = sTxtToFind.Replace("##oofTimeTo", _user.oofTimeTo)

            If String.IsNullOrEmpty(_user.oofTimeFrom) = False Then
                sTxtToFind = sTxtToFind.Replace("@@oofNotTimeFrom ", String.Empty)
                sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofNotTimeFrom")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofNotTimeFrom", String.Empty)
            sTxtToFind = sTxtToFind.Replace("##oofNotTimeFrom", String.Empty)

            If String.IsNullOrEmpty(_user.oofTimeTo) = False Then
                sTxtToFind = sTxtToFind.Replace("@@oofNotTimeTo ", String.Empty)
                sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofNotTimeTo")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofNotTimeTo", String.Empty)
            sTxtToFind = sTxtToFind.Replace("##oofNotTimeTo", String.Empty)

            ' Tokens with their own date pattern are resolved after the plain date placeholders.
            If sTxtToFind.IndexOf("oofformat") > -1 Then
                ' The whole settings object is passed here, where the text version passes only its
                ' pattern string.
                sTxtToFind = ReplaceFormattedHTMVariables([_user], sTxtToFind, cSettings)
            End If

            ' Same rules as in the text version: a token whose date is empty stays as typed,
            ' "from" strips "at" tokens, and "at" strips "from" and "to" tokens.
            If sTxtToFind.IndexOf("FuncMonthEN(from") > -1 AndAlso String.IsNullOrEmpty(_user.oofFrom) = False Then
                ' As in the text version, a stored date CDate cannot parse makes the month
                ' function throw to the outer Catch, and the template comes back unchanged.
                sTxtToFind = FuncMonthEN("from", sTxtToFind, _user.oofFrom)
                sTxtToFind = FuncMonthEN("at", sTxtToFind, "xx")
            End If
            If sTxtToFind.IndexOf("FuncMonthEN(to") > -1 AndAlso String.IsNullOrEmpty(_user.oofTo) = False Then
                sTxtToFind = FuncMonthEN("to", sTxtToFind, _user.oofTo)

            End If
            If sTxtToFind.IndexOf("FuncMonthEN(at") > -1 AndAlso String.IsNullOrEmpty(_user.oofAt) = False Then
                sTxtToFind = FuncMonthEN("at", sTxtToFind, _user.oofAt)
                sTxtToFind = FuncMonthEN("from", sTxtToFind, "xx")
                sTxtToFind = FuncMonthEN("to", sTxtToFind, "xx")
            End If
            If sTxtToFind.IndexOf("FuncMonthEN(back") > -1 AndAlso String.IsNullOrEmpty(_user.oofBack) = False Then
                sTxtToFind = FuncMonthEN("back", sTxtToFind, _user.oofBack)
            End If
            If sTxtToFind.IndexOf("FuncFormat(from") > -1 AndAlso String.IsNullOrEmpty(_user.oofFrom) = False Then
                sTxtToFind = FuncFormat("from", sTxtToFind, _user.oofFrom)
                sTxtToFind = FuncFormat("at", sTxtToFind, "xx")
            End If
            If sTxtToFind.IndexOf("FuncFormat(to") > -1 AndAlso String.IsNullOrEmpty(_user.oofTo) = False Then
                sTxtToFind = FuncFormat("to", sTxtToFind, _user.oofTo)

            End If
            If sTxtToFind.IndexOf("FuncFormat(at") > -1 AndAlso String.IsNullOrEmpty(_user.oofAt) = False Then
                sTxtToFind = FuncFormat("at", sTxtToFind, _user.oofAt)
                sTxtToFind = FuncFormat("from", sTxtToFind, "xx")
                sTxtToFind = FuncFormat("to", sTxtToFind, "xx")
            End If
            If sTxtToFind.IndexOf("FuncFormat(back") > -1 AndAlso String.IsNullOrEmpty(_user.oofBack) = False Then
                sTxtToFind = FuncFormat("back", sTxtToFind, _user.oofBack)
            End If

            If sTxtToFind.IndexOf("FuncMonthDE(from") > -1 AndAlso String.IsNullOrEmpty(_user.oofFrom) = False Then
                sTxtToFind = FuncMonthDE("from", sTxtToFind, _user.oofFrom)
                sTxtToFind = FuncMonthDE("at", sTxtToFind, "xx")

            End If
            If sTxtToFind.IndexOf("FuncMonthDE(to") > -1 AndAlso String.IsNullOrEmpty(_user.oofTo) = False Then
                sTxtToFind = FuncMonthDE("to", sTxtToFind, _user.oofTo)

            End If
            If sTxtToFind.IndexOf("FuncMonthDE(at") > -1 AndAlso String.IsNullOrEmpty(_user.oofAt) = False Then
                sTxtToFind = FuncMonthDE("at", sTxtToFind, _user.oofAt)
                sTxtToFind = FuncMonthDE("from", sTxtToFind, "xx")
                sTxtToFind = FuncMonthDE("to", sTxtToFind, "xx")
            End If
            If sTxtToFind.IndexOf("FuncMonthDE(back") > -1 AndAlso String.IsNullOrEmpty(_user.oofBack) = False Then
                sTxtToFind = FuncMonthDE("back", sTxtToFind, _user.oofBack)
            End If

            ' The forwarding fields follow the text version; only the line removal differs.
            If _user.altgivenName = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardgivenName ", _user.altgivenName) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardgivenName")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardgivenName", _user.altgivenName)
            sTxtToFind = sTxtToFind.Replace("##oofforwardgivenName", _user.altgivenName)

            If _user.altsn = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardsn ", _user.altsn) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardsn")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardsn", _user.altsn)
            sTxtToFind = sTxtToFind.Replace("##oofforwardsn", _user.altsn)

            If _user.altTitle = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardtitle ", _user.altTitle) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardtitle")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardtitle", _user.altTitle)
            sTxtToFind = sTxtToFind.Replace("##oofforwardtitle", _user.altTitle)

            If _user.altPhysicalDeliveryOfficeName = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardphysicaldeliveryofficename ", _user.altPhysicalDeliveryOfficeName) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardphysicaldeliveryofficename")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardphysicaldeliveryofficename", _user.altPhysicalDeliveryOfficeName)
            sTxtToFind = sTxtToFind.Replace("##oofforwardphysicaldeliveryofficename", _user.altPhysicalDeliveryOfficeName)

            If _user.altDisplayname = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwarddisplayName ", _user.altDisplayname) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwarddisplayName")
            sTxtToFind = sTxtToFind.Replace("@@oofforwarddisplayName", _user.altDisplayname)
            sTxtToFind = sTxtToFind.Replace("##oofforwarddisplayName", _user.altDisplayname)

            ' The true/false tags are handled before the ##oofforwarduser lines are removed, for
            ' the same prefix reason as in the text version.
            If _user.AltRecipient = "" Then
                sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardusertrue")
                sTxtToFind = sTxtToFind.Replace("##oofforwarduserfalse", "")
                sTxtToFind = sTxtToFind.Replace("@@oofforwarduser ", _user.AltRecipient)
                sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwarduser")
            Else
                sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwarduserfalse")
                sTxtToFind = sTxtToFind.Replace("##oofforwardusertrue", "")

            End If

            sTxtToFind = sTxtToFind.Replace("@@oofforwarduser", _user.AltRecipient)
            sTxtToFind = sTxtToFind.Replace("##oofforwarduser", _user.AltRecipient)
            ' With LowerCaseMail set, AltRecipientmail must not be Nothing.
            If cSettings.LowerCaseMail Then _user.AltRecipientmail = _user.AltRecipientmail.ToLower
            If _user.AltRecipientmail = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardmail ", _user.AltRecipientmail) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardmail")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardmail", _user.AltRecipientmail)
            sTxtToFind = sTxtToFind.Replace("##oofforwardmail", _user.AltRecipientmail)

            If _user.AltRecipienttelephoneNumber = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardtelephoneNumber ", _user.AltRecipienttelephoneNumber) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardtelephoneNumber")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardtelephoneNumber", _user.AltRecipienttelephoneNumber)
            sTxtToFind = sTxtToFind.Replace("##oofforwardtelephoneNumber", _user.AltRecipienttelephoneNumber)

            If _user.AltRecipientMobile = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardmobile ", _user.AltRecipientMobile) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardmobile")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardmobile", _user.AltRecipientMobile)
            sTxtToFind = sTxtToFind.Replace("##oofforwardmobile", _user.AltRecipientMobile)

            If _user.AltRecipientfacsimileTelephoneNumber = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardfacsimileTelephoneNumber ", _user.AltRecipientfacsimileTelephoneNumber) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardfacsimileTelephoneNumber")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardfacsimileTelephoneNumber", _user.AltRecipientfacsimileTelephoneNumber)
            sTxtToFind = sTxtToFind.Replace("##oofforwardfacsimileTelephoneNumber", _user.AltRecipientfacsimileTelephoneNumber)

            If _user.AltRecipienthomePhone = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardhomePhone ", _user.AltRecipienthomePhone) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardhomePhone")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardhomePhone", _user.AltRecipienthomePhone)
            sTxtToFind = sTxtToFind.Replace("##oofforwardhomePhone", _user.AltRecipienthomePhone)

            ' Descending from 14 because "oofforwardxData1" is a prefix of the names for 10 to 14.
            If _user(14) = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardxData14 ", _user(14)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardxData14")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData14", _user(14))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData14", _user(14))

            If _user(13) = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardxData13 ", _user(13)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardxData13")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData13", _user(13))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData13", _user(13))

            If _user(12) = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardxData12 ", _user(12)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardxData12")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData12", _user(12))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData12", _user(12))

            If _user(11) = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardxData11 ", _user(11)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardxData11")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData11", _user(11))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData11", _user(11))

            If _user(10) = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardxData10 ", _user(10)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardxData10")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData10", _user(10))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData10", _user(10))

            If _user(9) = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardxData9 ", _user(9)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardxData9")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData9", _user(9))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData9", _user(9))

            If _user(8) = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardxData8 ", _user(8)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardxData8")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData8", _user(8))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData8", _user(8))

            If _user(7) = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardxData7 ", _user(7)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardxData7")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData7", _user(7))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData7", _user(7))

            If _user(6) = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardxData6 ", _user(6)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardxData6")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData6", _user(6))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData6", _user(6))

            If _user(5) = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardxData5 ", _user(5)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardxData5")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData5", _user(5))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData5", _user(5))

            If _user(4) = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardxData4 ", _user(4)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardxData4")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData4", _user(4))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData4", _user(4))

            If _user(3) = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardxData3 ", _user(3)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardxData3")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData3", _user(3))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData3", _user(3))

            If _user(2) = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardxData2 ", _user(2)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardxData2")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData2", _user(2))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData2", _user(2))

            If _user(1) = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardxData1 ", _user(1)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardxData1")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardxData1", _user(1))
            sTxtToFind = sTxtToFind.Replace("##oofforwardxData1", _user(1))

            ' The ornotol placeholder runs before "oofforwardornot", which is its prefix.
            If str_isMailForward = "" Then sTxtToFind = sTxtToFind.Replace("@@oofforwardornotol ", str_isMailForwardOL) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardornotol")
            sTxtToFind = sTxtToFind.Replace("@@oofforwardornotol", str_isMailForwardOL)
            sTxtToFind = sTxtToFind.Replace("##oofforwardornotol", str_isMailForwardOL)

            If str_isMailForward = "" Then
                sTxtToFind = sTxtToFind.Replace("@@oofforwardornot ", str_isMailForward) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardornot")
                sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardfalse")
                sTxtToFind = sTxtToFind.Replace("##oofforwardtrue", "")
            Else
                sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofforwardtrue")
                sTxtToFind = sTxtToFind.Replace("##oofforwardfalse", "")
            End If
            sTxtToFind = sTxtToFind.Replace("@@oofforwardornot", str_isMailForward)
            sTxtToFind = sTxtToFind.Replace("##oofforwardornot", str_isMailForward)

            ' For external recipients the ##oofinternal lines go; for internal recipients the
            ' ##oofexternal lines go.
            If MessageIsForExternal = True Then
                ' Same audience rule as in the text version. Here the cut reaches from the tag
                ' before the marker to past the next <br>.
                sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofinternal")
                sTxtToFind = sTxtToFind.Replace("##oofexternal", "")
            Else
                sTxtToFind = ReplaceInHTM(sTxtToFind, "##oofexternal")
                sTxtToFind = sTxtToFind.Replace("##oofinternal", "")
            End If

            ' Descending from 15 because "xData1" is a prefix of the names for 10 to 15.
            If _user.xData(15) = "" Then sTxtToFind = sTxtToFind.Replace("@@xData15 ", _user.xData(15)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##xData15")
            sTxtToFind = sTxtToFind.Replace("@@xData15", _user.xData(15))
            sTxtToFind = sTxtToFind.Replace("##xData15", _user.xData(15))

            If _user.xData(14) = "" Then sTxtToFind = sTxtToFind.Replace("@@xData14 ", _user.xData(14)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##xData14")
            sTxtToFind = sTxtToFind.Replace("@@xData14", _user.xData(14))
            sTxtToFind = sTxtToFind.Replace("##xData14", _user.xData(14))

            If _user.xData(13) = "" Then sTxtToFind = sTxtToFind.Replace("@@xData13 ", _user.xData(13)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##xData13")
            sTxtToFind = sTxtToFind.Replace("@@xData13", _user.xData(13))
            sTxtToFind = sTxtToFind.Replace("##xData13", _user.xData(13))

            If _user.xData(12) = "" Then sTxtToFind = sTxtToFind.Replace("@@xData12 ", _user.xData(12)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##xData12")
            sTxtToFind = sTxtToFind.Replace("@@xData12", _user.xData(12))
            sTxtToFind = sTxtToFind.Replace("##xData12", _user.xData(12))

            If _user.xData(11) = "" Then sTxtToFind = sTxtToFind.Replace("@@xData11 ", _user.xData(11)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##xData11")
            sTxtToFind = sTxtToFind.Replace("@@xData11", _user.xData(11))
            sTxtToFind = sTxtToFind.Replace("##xData11", _user.xData(11))

            If _user.xData(10) = "" Then sTxtToFind = sTxtToFind.Replace("@@xData10 ", _user.xData(10)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##xData10")
            sTxtToFind = sTxtToFind.Replace("@@xData10", _user.xData(10))
            sTxtToFind = sTxtToFind.Replace("##xData10", _user.xData(10))

            If _user.xData(9) = "" Then sTxtToFind = sTxtToFind.Replace("@@xData9 ", _user.xData(9)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##xData9")
            sTxtToFind = sTxtToFind.Replace("@@xData9", _user.xData(9))
            sTxtToFind = sTxtToFind.Replace("##xData9", _user.xData(9))

            If _user.xData(8) = "" Then sTxtToFind = sTxtToFind.Replace("@@xData8 ", _user.xData(8)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##xData8")
            sTxtToFind = sTxtToFind.Replace("@@xData8", _user.xData(8))
            sTxtToFind = sTxtToFind.Replace("##xData8", _user.xData(8))

            If _user.xData(7) = "" Then sTxtToFind = sTxtToFind.Replace("@@xData7 ", _user.xData(7)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##xData7")
            sTxtToFind = sTxtToFind.Replace("@@xData7", _user.xData(7))
            sTxtToFind = sTxtToFind.Replace("##xData7", _user.xData(7))

            If _user.xData(6) = "" Then sTxtToFind = sTxtToFind.Replace("@@xData6 ", _user.xData(6)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##xData6")
            sTxtToFind = sTxtToFind.Replace("@@xData6", _user.xData(6))
            sTxtToFind = sTxtToFind.Replace("##xData6", _user.xData(6))

            If _user.xData(5) = "" Then sTxtToFind = sTxtToFind.Replace("@@xData5 ", _user.xData(5)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##xData5")
            sTxtToFind = sTxtToFind.Replace("@@xData5", _user.xData(5))
            sTxtToFind = sTxtToFind.Replace("##xData5", _user.xData(5))

            If _user.xData(4) = "" Then sTxtToFind = sTxtToFind.Replace("@@xData4 ", _user.xData(4)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##xData4")
            sTxtToFind = sTxtToFind.Replace("@@xData4", _user.xData(4))
            sTxtToFind = sTxtToFind.Replace("##xData4", _user.xData(4))

            If _user.xData(3) = "" Then sTxtToFind = sTxtToFind.Replace("@@xData3 ", _user.xData(3)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##xData3")
            sTxtToFind = sTxtToFind.Replace("@@xData3", _user.xData(3))
            sTxtToFind = sTxtToFind.Replace("##xData3", _user.xData(3))

            If _user.xData(2) = "" Then sTxtToFind = sTxtToFind.Replace("@@xData2 ", _user.xData(2)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##xData2")
            sTxtToFind = sTxtToFind.Replace("@@xData2", _user.xData(2))
            sTxtToFind = sTxtToFind.Replace("##xData2", _user.xData(2))

            If _user.xData(1) = "" Then sTxtToFind = sTxtToFind.Replace("@@xData1 ", _user.xData(1)) : sTxtToFind = ReplaceInHTM(sTxtToFind, "##xData1")
            sTxtToFind = sTxtToFind.Replace("@@xData1", _user.xData(1))
            sTxtToFind = sTxtToFind.Replace("##xData1", _user.xData(1))

            If Demoversion Then
                ' The notice is built as HTML markup, and Chr(34) supplies the double quotes
                ' around the link target.
                Dim clone As String = "<br><font face=Arial, size=2><strong>Diese Abwesenheit wurde durch Out-of-Office Manager erstellt, Bestellung und weitere Informationen unter: <a href=" & Chr(34) & "https://www.absence-manager.example" & Chr(34) & ">https://www.absence-manager.example</a><br>"
                clone = clone & "<br><strong>This absence was created by Out-of-Office Manager. Enter license key to remove this message. More information: <a href=" & Chr(34) & "https://www.absence-manager.example" & Chr(34) & ">https://www.absence-manager.example</a></strong></font>"
                ' The notice is inserted before every "</body", matched without regard to case. A
                ' body with no closing tag gets no notice. The inserted text itself contains
                ' "</body", which is why ReplaceCI skips past each insert.
                sTxtToFind = ReplaceCI(sTxtToFind, "</body", clone & "</body", , , False)
            End If

            Return sTxtToFind
        Catch ex2 As Exception
            ' Logs the login and the full template text, then returns the template unchanged.
            Log.Error("ReplaceInhtmVariable " & [_user].Login & " --- " & s)
            Return s
        End Try


    End Function
    ''' <summary>
    ''' Replaces Find with Replacement. With Count = -1 every match is replaced; otherwise only the
    ''' first Count matches. Returns Nothing when Text or Find is Nothing.
    ''' </summary>
    Public Function ReplaceCI(Text As String, Find As String, ByRef Replacement As String, Optional Start As Integer = 1, Optional Count As Integer = -1, Optional CaseSensitive As Boolean = True) As String
        ' Start is 1-based. Any other value cuts Text to begin at that position before the search,
        ' and the result is built from the cut text.
        If Not Start = 1 Then
            Text = Text.Substring(Start - 1)
        End If

        ' Nothing for Text or Find gives Nothing instead of an exception.
        If Not Text Is Nothing AndAlso Not Find Is Nothing Then

            If CaseSensitive Then
                ' counter is the number of the replacement just made and is checked against Count
                ' after each one, so Count = 1 stops after the first match.
                Dim counter As Integer = 1
                Dim f As Integer = 0

                While True
                    'find start index
                    f = Text.IndexOf(Find, f)

                    'no (more) finds
                    If f = -1 Then
                        Exit While
                    End If

                    ' Example: Text "a</body>", Find "</body", Replacement "X</body". f = 1 and
                    ' Text becomes "aX</body>". f then moves to 1 + 7 = 8, past the inserted text,
                    ' and no further match is found.
                    Text = Text.Substring(0, f) & Replacement & Text.Substring(f + Find.Length)

                    ' counter starts at 1 and only grows, so a Count of 0 or below, other than -1,
                    ' never equals it and every match is replaced, as with -1.
                    If Not Count = -1 AndAlso Count = counter Then
                        Exit While
                    End If

                    counter += 1
                    ' Searching on after the inserted text keeps a Replacement that contains Find
                    ' from being matched again. The notice inserted before "</body" does contain
                    ' it, and re-matching would never end.
                    f += Replacement.Length
                End While

                Return Text
            Else
                ' Matches are searched in a lowered copy that is never edited, so its indices stay
                ' those of the original text. offset adds the length change of all earlier
                ' replacements to map a match into the edited Text. Example: Text
                ' "a</BODY>b</body>", Find "</body", Replacement "X</body" (difference 1). The
                ' first match at 1 gives "aX</body>b</body>"; the second match, at 9 in the copy,
                ' is replaced at 10 in Text.
                Find = Find.ToLower()
                ' difference is how much each replacement lengthens Text; it is negative when
                ' Replacement is shorter than Find.
                Dim difference As Integer = Replacement.Length - Find.Length
                ' Only Find and this copy are lowered, and Text keeps its case, so everything
                ' outside the matches comes back as it was.
                Dim lowerCase As String = Text.ToLower()
                Dim counter As Integer = 1

                Dim index As Integer = 0
                Dim offset As Integer = 0
                Dim newIndex As Integer

                While True
                    ' Searching the lowered copy makes "</BODY" and "</body" match alike.
                    index = lowerCase.IndexOf(Find, index)
                    If index = -1 Then
                        Exit While
                    End If

                    newIndex = index + offset
                    ' The matched characters are cut from Text, so their case there is lost and
                    ' Replacement goes in as given.
                    Text = Text.Substring(0, newIndex) & Replacement & Text.Substring(newIndex + Find.Length)
                    offset += difference

                    ' Same Count rule as in the case-sensitive branch.
                    If Not Count = -1 AndAlso Count = counter Then
                        Exit While
                    End If

                    counter += 1
                    ' The lowered copy is unchanged, so searching from one past the match start
                    ' never sees inserted text.
                    index += 1
                End While

                Return Text
            End If

        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' HTML counterpart of ReplaceInTXT. It removes the stretch around each match of str_Var,
    ''' bounded by the nearest tag before it and the next &lt;br&gt; (or an earlier &lt;hr&gt;)
    ''' after it. Example: "a&lt;br&gt;b ##x c&lt;br&gt;d" becomes "a&lt;br /&gt;d". Nothing changes
    ''' when str_Var is absent. When it is present, every &lt;br&gt; in the whole text comes back as
    ''' &lt;br /&gt;, not only the ones next to the match.
    ''' </summary>
    Public Function ReplaceInHTM(ByVal str_Source As String, ByVal str_Var As String) As String
        Try
            While InStr(str_Source, str_Var) > 0
                ' Folds <br /> into <br> so a single search string finds both spellings. Each pass
                ' ends by turning them back into <br />, and the next pass folds them again.
                str_Source = str_Source.Replace("<br />", "<br>")
                Dim p1, p2, p3, p4 As Integer

                ' p1 is the 0-based index of the token. As a 1-based InStr start it points one
                ' character before the token, and Math.Max keeps it at 1 when the token opens the
                ' text, so the <br> search finds the next break after the token.
                p1 = InStr(str_Source, str_Var) - 1
                p2 = InStr(Math.Max(p1, 1), str_Source, "<br>")
                ' Only the literal "<hr>" counts as a separator here; "<hr />" or an <hr> with
                ' attributes is not matched.
                p3 = InStr(Math.Max(p1, 1), str_Source, "<hr>")
                If p3 > 0 Then
                    ' When an <hr> comes before the next <br>, the cut has to stop in front of the
                    ' <hr> so that rule stays in the output. p2 is set 4 back here, and the +4
                    ' below brings it back onto the <hr>. Example: "a<br>b ##x c<hr>d<br>e" gives
                    ' "a<br /><hr>d<br />e".
                    If p3 < p2 Then
                        p2 = p3
                        p2 = p2 - 4
                    End If
                End If
                ' +4 moves past the four characters of "<br>", so that break goes with the removed
                ' line.
                If p2 > 0 Then p2 = p2 + 4
                ' No break after the token: the line ends with it, the text after it stays.
                If p2 = 0 Then p2 = p1 + str_Var.Length + 1
                Dim sz As String
                Dim sz1 As String
                Dim sz2 As String
                sz = str_Source
                str_Source = Left(sz, p1)

                ' The prefix is reversed so InStr finds the last tag before the token; ">rb<" is
                ' "<br>" backwards. Without a <br>, any closing ">" counts. An "<hr>" closer to
                ' the token wins over both.
                sz1 = StrReverse(str_Source)
                ' p4 counts from the end of the prefix: p4 = 1 means the prefix ends with "<br>".
                p4 = InStr(sz1, ">rb<")
                If p4 = 0 Then
                    ' Example without a <br>: "<p>hi ##x<br>y" has the prefix "<p>hi ", whose
                    ' nearest ">" is the one of "<p>". The tag stays, "hi ##x<br>" goes, and the
                    ' result is "<p>y".
                    p4 = InStr(sz1, ">")
                End If
                If InStr(sz1, ">rh<") > 0 Then
                    If InStr(sz1, ">rh<") < p4 Then
                        ' Example: for the prefix "a<br>b<hr>c " the reversed "<hr>" is found at 3
                        ' and the "<br>" at 8, so p4 is 3. The kept part is then "a<br>b<hr>", cut
                        ' just after the rule.
                        p4 = InStr(sz1, ">rh<")
                    End If
                End If
                ' No tag at all before the token means only the text from the token to the end of
                ' the next break is removed. Whatever precedes the token stays.
                If p4 = 0 Then
                    ' Example: "hi ##x<br>y" has no ">" before the token, so "hi " is kept,
                    ' "##x<br>" goes, and the result is "hi y".
                    sz1 = Mid(sz, p2)
                    sz1 = str_Source & sz1
                    sz1 = sz1.Replace("<br>", "<br />")
                    str_Source = sz1
                Else
                    ' p1 - p4 + 1 is the length up to and including the ">" of that tag, so the
                    ' tag itself is kept. In the example the prefix "a<br>b " has length 7 and
                    ' ">rb<" sits at 3, giving 5, which is "a<br>".
                    p1 = p1 - p4 + 1
                    sz1 = Left(sz, p1)
                    sz2 = Mid(sz, p2)
                    sz1 = sz1 & sz2
                    sz1 = sz1.Replace("<br>", "<br />")
                    str_Source = sz1
                End If
            End While
            ' With no match the loop body never runs, so the text comes back exactly as passed,
            ' <br /> spellings included.
            Return str_Source
        Catch ex As Exception
            Return str_Source
        End Try
    End Function
End Class
