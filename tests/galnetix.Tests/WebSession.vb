Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' One visitor of the site: cookies, redirects followed (Url and Status are those of the last
''' answer), and the Web Forms form of the page read back (hidden fields, view state, event
''' validation and the values of its controls) so that it can be posted like a browser does.
''' Controls are named by their full name or by their ID (the last part of the name).
''' </summary>
Public Class WebSession
    Implements IDisposable

    Private ReadOnly _client As HttpClient
    Private _action As Uri
    Private _buttons As New Dictionary(Of String, String)
    Private _checks As New Dictionary(Of String, String)

    ''' <summary>The visitor's cookies (the site marks its own Secure; a test may hand one back as a browser over https does).</summary>
    Public ReadOnly Property Cookies As New CookieContainer
    Public Property Url As Uri
    Public Property Status As HttpStatusCode
    Public Property Html As String = ""
    ''' <summary>The form's fields as the page sends them; change them before Click or PostBack.</summary>
    Public Property Fields As New Dictionary(Of String, String)

    Public Sub New(baseUrl As Uri)
        Url = baseUrl
        _client = New HttpClient(New HttpClientHandler With {.CookieContainer = Cookies, .AllowAutoRedirect = False}) With {.Timeout = TimeSpan.FromSeconds(120)}
        _client.DefaultRequestHeaders.ExpectContinue = False
    End Sub

    Public Function [Get](path As String) As HttpStatusCode
        Return Send(New HttpRequestMessage(HttpMethod.Get, New Uri(Url, path)))
    End Function

    ''' <summary>Sets a text box, hidden field, text area or select (by option value).</summary>
    Public Sub SetField(id As String, value As String)
        Fields(FindName(id, Fields.Keys)) = value
    End Sub

    Public Sub Check(id As String, Optional checked As Boolean = True)
        Dim name As String = FindName(id, _checks.Keys)
        If checked Then Fields(name) = _checks(name) Else Fields.Remove(name)
    End Sub

    ''' <summary>Posts the form through a submit button (value: the button's own unless given).</summary>
    Public Function Click(id As String, Optional value As String = Nothing) As HttpStatusCode
        Dim name As String = FindName(id, _buttons.Keys)
        Dim posted As New Dictionary(Of String, String)(Fields)
        posted(name) = If(value, _buttons(name))
        Return Post(posted)
    End Function

    ''' <summary>Posts the form as __doPostBack(target, argument) does.</summary>
    Public Function PostBack(target As String, Optional argument As String = "") As HttpStatusCode
        Dim targets = Regex.Matches(Html, "__doPostBack\((?:'|&#39;)([^'&]+)").Cast(Of Match).Select(Function(m) m.Groups(1).Value).Distinct()
        Dim posted As New Dictionary(Of String, String)(Fields)
        posted("__EVENTTARGET") = If(targets.Contains(target), target, FindName(target, targets.Concat(Fields.Keys).Concat(_checks.Keys)))
        posted("__EVENTARGUMENT") = argument
        Return Post(posted)
    End Function

    ''' <summary>Posts JSON to a page method (page.aspx/method) as the page's script does; returns the answer.</summary>
    Public Function PostJson(path As String, json As String) As String
        Using answer As HttpResponseMessage = _client.PostAsync(New Uri(Url, path), New StringContent(json, Encoding.UTF8, "application/json")).Result
            Return answer.Content.ReadAsStringAsync().Result
        End Using
    End Function

    Private Function Post(posted As Dictionary(Of String, String)) As HttpStatusCode
        Dim body As String = String.Join("&", posted.Select(Function(f) WebUtility.UrlEncode(f.Key) & "=" & WebUtility.UrlEncode(f.Value)))
        Return Send(New HttpRequestMessage(HttpMethod.Post, _action) With {
            .Content = New StringContent(body, Encoding.UTF8, "application/x-www-form-urlencoded")})
    End Function

    Private Function Send(request As HttpRequestMessage) As HttpStatusCode
        Dim response As HttpResponseMessage = _client.SendAsync(request).Result
        Url = request.RequestUri
        For hops As Integer = 1 To 10
            If CInt(response.StatusCode) < 300 OrElse CInt(response.StatusCode) >= 400 OrElse response.Headers.Location Is Nothing Then Exit For
            Url = New Uri(Url, response.Headers.Location)
            response.Dispose()
            response = _client.GetAsync(Url).Result
        Next
        Status = response.StatusCode
        Html = response.Content.ReadAsStringAsync().Result
        response.Dispose()
        ReadForm()
        Return Status
    End Function

    ' Name of a control: the full name, or the one whose last part ($-separated) is the ID.
    Private Function FindName(id As String, names As IEnumerable(Of String)) As String
        Dim found As String = names.FirstOrDefault(Function(n) n = id OrElse n.EndsWith("$" & id))
        If found Is Nothing Then Throw New KeyNotFoundException("No control '" & id & "' on " & Url.ToString())
        Return found
    End Function

    Private Shared Function Attributes(tag As String) As Dictionary(Of String, String)
        Dim a As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each m As Match In Regex.Matches(tag, "\s([\w:-]+)(?:\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s""'>]+)))?")
            a(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value)
        Next
        Return a
    End Function

    Private Sub ReadForm()
        Fields = New Dictionary(Of String, String)
        _buttons = New Dictionary(Of String, String)
        _checks = New Dictionary(Of String, String)
        Dim form As Match = Regex.Match(Html, "<form\b([^>]*)>(.*?)</form>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        If Not form.Success Then Return
        Dim action As String = Nothing
        _action = If(Attributes(form.Groups(1).Value).TryGetValue("action", action) AndAlso action <> "", New Uri(Url, action), Url)
        Dim opts As RegexOptions = RegexOptions.Singleline Or RegexOptions.IgnoreCase
        For Each m As Match In Regex.Matches(form.Groups(2).Value, "<(?<k>input)\b(?<a>[^>]*)>", opts).Cast(Of Match).Concat(
                Regex.Matches(form.Groups(2).Value, "<(?<k>button|select|textarea)\b(?<a>[^>]*)>(?<c>.*?)</\k<k>>", opts).Cast(Of Match))
            Dim kind As String = m.Groups("k").Value.ToLowerInvariant()
            Dim a = Attributes(m.Groups("a").Value)
            Dim name As String = Nothing, type As String = Nothing, value As String = Nothing
            If Not a.TryGetValue("name", name) OrElse a.ContainsKey("disabled") Then Continue For
            If Not a.TryGetValue("type", type) Then type = If(kind = "button", "submit", "text")
            type = type.ToLowerInvariant()
            If Not a.TryGetValue("value", value) Then value = ""
            If kind = "select" Then
                Dim options = Regex.Matches(m.Groups("c").Value, "<option\b([^>]*)>([^<]*)", RegexOptions.IgnoreCase).Cast(Of Match)
                Dim chosen = If(options.LastOrDefault(Function(o) Attributes(o.Groups(1).Value).ContainsKey("selected")), options.FirstOrDefault())
                If chosen IsNot Nothing Then
                    Dim oa = Attributes(chosen.Groups(1).Value)
                    Fields(name) = If(oa.ContainsKey("value"), oa("value"), WebUtility.HtmlDecode(chosen.Groups(2).Value).Trim())
                End If
            ElseIf kind = "textarea" Then
                Fields(name) = WebUtility.HtmlDecode(m.Groups("c").Value)
            ElseIf type = "submit" OrElse type = "image" Then
                If Not _buttons.ContainsKey(name) Then _buttons(name) = value
            ElseIf type = "checkbox" OrElse type = "radio" Then
                If Not a.ContainsKey("value") Then value = "on"
                If Not _checks.ContainsKey(name) OrElse type = "checkbox" Then _checks(name) = value
                If a.ContainsKey("checked") Then Fields(name) = value
            ElseIf type <> "button" AndAlso type <> "reset" AndAlso type <> "file" Then
                Fields(name) = value
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _client.Dispose()
    End Sub

End Class
