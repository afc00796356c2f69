' Stand-in for the commercial SautinSoft HtmlToRtf library, written from this project's callers:
' only HTML to plain text is used (OoFTemplateService.ConvertHtmlToTxt, UserResource). The HTML is
' parsed by HtmlAgilityPack.
Imports System.Text
Imports System.Text.RegularExpressions
Imports HtmlAgilityPack

Namespace SautinSoft

    Public Class HtmlToRtf

        Public Enum eOutputFormat
            Rtf = 0
            Text = 1
        End Enum

        ''' <summary>Kept for the callers; not used.</summary>
        Public Property Serial As String = String.Empty

        ''' <summary>When set, a link whose address differs from its text is written as "text (address)".</summary>
        Public Property PreserveHyperlinks As Boolean

        ''' <summary>Only Text is supported.</summary>
        Public Property OutputFormat As eOutputFormat = eOutputFormat.Text

        Private Shared ReadOnly BlockElements As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "address", "article", "aside", "blockquote", "center", "dd", "div", "dl", "dt", "fieldset",
            "footer", "form", "header", "hr", "li", "ol", "section", "table", "tr", "ul"}
        Private Shared ReadOnly ParagraphElements As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "p", "h1", "h2", "h3", "h4", "h5", "h6", "pre"}
        Private Shared ReadOnly SkippedElements As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "head", "script", "style", "title", "meta", "link", "object", "noscript"}

        Private _sb As StringBuilder
        Private _pendingBreaks As Integer

        ''' <summary>
        ''' Returns the text of the HTML: one line per line break or block, a blank line between
        ''' paragraphs, cells separated by tabs. Every line, the last one too, ends with a line break.
        ''' </summary>
        Public Function ConvertString(html As String) As String
            ' Asking for RTF throws in this stub, whereas the SautinSoft converter produces RTF as
            ' its main output; only conversion to plain text is imitated here, by walking the
            ' HtmlAgilityPack node tree.
            If OutputFormat <> eOutputFormat.Text Then Throw New NotSupportedException("Only eOutputFormat.Text is supported.")
            If String.IsNullOrEmpty(html) Then Return String.Empty

            Dim doc As New HtmlDocument()
            doc.LoadHtml(html)

            _sb = New StringBuilder()
            _pendingBreaks = 0
            WriteNode(doc.DocumentNode, False)

            Dim text As String = _sb.ToString().TrimEnd(" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf)
            If text.Length = 0 Then Return String.Empty
            Return text & Environment.NewLine
        End Function

        Private Sub WriteNode(node As HtmlNode, inPre As Boolean)
            Select Case node.NodeType
                Case HtmlNodeType.Comment
                    Return
                Case HtmlNodeType.Text
                    WriteText(HtmlEntity.DeEntitize(DirectCast(node, HtmlTextNode).Text), inPre)
                    Return
            End Select

            Dim name As String = node.Name
            If SkippedElements.Contains(name) Then Return

            Select Case name.ToLowerInvariant()
                Case "br"
                    If _sb.Length > 0 Then _pendingBreaks += 1
                    Return
                Case "td", "th"
                    Dim prev As HtmlNode = node.PreviousSibling
                    While prev IsNot Nothing AndAlso prev.NodeType <> HtmlNodeType.Element
                        prev = prev.PreviousSibling
                    End While
                    If prev IsNot Nothing AndAlso (prev.Name = "td" OrElse prev.Name = "th") Then WriteText(ControlChars.Tab, True)
            End Select

            Dim isParagraph As Boolean = ParagraphElements.Contains(name)
            Dim isBlock As Boolean = isParagraph OrElse BlockElements.Contains(name)
            If isBlock Then Break(If(isParagraph, 2, 1))

            Dim pre As Boolean = inPre OrElse String.Equals(name, "pre", StringComparison.OrdinalIgnoreCase)
            For Each child As HtmlNode In node.ChildNodes
                WriteNode(child, pre)
            Next

            If String.Equals(name, "a", StringComparison.OrdinalIgnoreCase) AndAlso PreserveHyperlinks Then
                Dim href As String = HtmlEntity.DeEntitize(node.GetAttributeValue("href", String.Empty)).Trim()
                Dim linkText As String = HtmlEntity.DeEntitize(node.InnerText).Trim()
                Dim shown As String = Regex.Replace(href, "^mailto:", "", RegexOptions.IgnoreCase)
                If href.Length > 0 AndAlso Not href.StartsWith("#") AndAlso Not String.Equals(shown, linkText, StringComparison.OrdinalIgnoreCase) Then
                    WriteText(" (" & href & ")", True)
                End If
            End If

            If isBlock Then Break(If(isParagraph, 2, 1))
        End Sub

        Private Sub Break(count As Integer)
            If _sb.Length = 0 Then Return
            _pendingBreaks = Math.Max(_pendingBreaks, count)
        End Sub

        Private Sub WriteText(text As String, keepSpaces As Boolean)
            If Not keepSpaces Then
                text = Regex.Replace(text, "[ \t\r\n\f]+", " ")
            Else
                text = Regex.Replace(text, "\r\n|\r|\n", Environment.NewLine)
            End If
            text = text.Replace(ChrW(160), " "c)

            Dim atLineStart As Boolean = _sb.Length = 0 OrElse _pendingBreaks > 0 OrElse EndsWithNewLine()
            If Not keepSpaces AndAlso (atLineStart OrElse EndsWith(" "c) OrElse EndsWith(ControlChars.Tab)) Then text = text.TrimStart(" "c)
            If text.Length = 0 Then Return

            If _pendingBreaks > 0 Then
                TrimTrailingSpaces()
                For i As Integer = 1 To _pendingBreaks
                    _sb.Append(Environment.NewLine)
                Next
                _pendingBreaks = 0
            End If
            _sb.Append(text)
        End Sub

        Private Function EndsWith(c As Char) As Boolean
            Return _sb.Length > 0 AndAlso _sb(_sb.Length - 1) = c
        End Function

        Private Function EndsWithNewLine() As Boolean
            Return EndsWith(ControlChars.Lf)
        End Function

        Private Sub TrimTrailingSpaces()
            Dim n As Integer = _sb.Length
            While n > 0 AndAlso (_sb(n - 1) = " "c OrElse _sb(n - 1) = ControlChars.Tab)
                n -= 1
            End While
            _sb.Length = n
        End Sub
    End Class

End Namespace
