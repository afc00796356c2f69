' Wraps the template web service held in gSettings.cWS, which lists, reads, saves and deletes HTML
' templates, and adds string helpers for template HTML. Stored templates reference images as
' images/name, while the view uses /disclaimerimage.aspx?filename=name. PrepareViewHtmlBody turns
' the stored form into the view form, and PrepareSaveHtmlBody turns it back before saving. Only
' GetTemplates creates the service client, and the other service methods use gSettings.cWS as it
' is, so it must already be set, for example by an earlier GetTemplates call.
Imports System.Text.RegularExpressions

Public Class OoFTemplateService

    Shared Log As NLog.Logger = NLog.LogManager.GetLogger("OofDelegatesPage")

    Public Shared Function GetTemplates() As List(Of Models.TemplateModel)
        Dim list As New List(Of Models.TemplateModel)

        If gSettings.cWS Is Nothing Then gSettings.cWS = New clsWebService(gSettings.GlobalSettings, False)

        ' Also replaces GlobalSettings.Templates with the fresh list; each returned model carries
        ' only the file name.
        gSettings.GlobalSettings.Templates = gSettings.cWS.Service_Template_List_All

        For i = 0 To gSettings.GlobalSettings.Templates.Count - 1
            Dim objTemplate As New Models.TemplateModel
            objTemplate.File = gSettings.GlobalSettings.Templates.Item(i)
            list.Add(objTemplate)
        Next

        Return list
    End Function

    Public Shared Function GetBodyPartFromHtmCode(htmCode As String) As String
        Dim result As String = htmCode
        ' Non-greedy and matching across lines, so it returns the content between the first body
        ' start tag and the first closing body tag: <BODY class=x>Hi</BODY> gives Hi. Input
        ' without a body element comes back unchanged.
        Dim body As Match = Regex.Match(htmCode, "(<body[^>]*>)(.*?)(</body>)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If (body.Success) Then
            result = body.Groups(2).ToString()
        End If
        Return result
    End Function

    Public Shared Function GetTemplate(fileName As String) As Models.TemplateModel
        Dim result As New Models.TemplateModel
        Dim content As String = gSettings.cWS.Service_Template_Read(fileName)

        Log.Debug($"Template-loaded: {fileName}")

        result.File = fileName
        result.Description = ""
        result.Body = content

        Return result
    End Function

    Public Shared Function SaveTemplate(fileName As String, sHtml As String, sText As String) As Boolean
        Dim result As Boolean = False
        Dim fName As String = String.Empty
        ' Appends .htm unless the name already ends with it in any case: Info becomes Info.htm,
        ' and a.HTM stays as it is.
        If (fileName.ToLower().EndsWith(".htm")) Then
            fName = fileName
        Else
            fName = fileName & ".htm"
        End If

        ' The old file is deleted first. When that delete returns False, nothing is created
        ' and False is returned; otherwise the result of the create call is returned.
        result = gSettings.cWS.Service_Template_Delete_Single(fName)

        If (result = True) Then
            result = gSettings.cWS.Service_Template_Create(fName, sHtml)
        End If

        Return result
    End Function

    Public Shared Sub DeleteTemplate(fileName As String)
        ' The name must contain a dot, and the text after the last dot is replaced, so a.b.txt
        ' deletes a.b.htm.
        Dim htmFileName As String = fileName.Substring(0, fileName.LastIndexOf(".")) & ".htm"
        gSettings.cWS.Service_Template_Delete_Single(htmFileName)
    End Sub

    Public Shared Function CleanFilename(filename As String) As String
        ' Transliterates German umlauts and ß and turns spaces into hyphens, so Über uns becomes
        ' UEber-uns; other characters pass through.
        Return filename.Replace("ß", "ss").Replace("ä", "ae").Replace("Ä", "Ae").Replace("ö", "oe").Replace("Ö", "Oe").Replace("ü", "ue").Replace("Ü", "UE").Replace(" ", "-")
    End Function

    Public Shared Function GetTextTemplate(fileName As String) As String
        Dim content As String = gSettings.cWS.Service_Template_Read(fileName)

        Log.Debug($"Template-loaded: {fileName}")

        Dim result As New Models.TemplateModel
        result.File = fileName
        result.Description = ""
        result.Body = content
        Return result.Body
    End Function

    Public Shared Function ConvertHtmlToTxt(html As String) As String

        Dim converter As New SautinSoft.HtmlToRtf()
        ' Produces plain text with hyperlinks kept; the converter gets its Serial before
        ' converting.
        If (Not converter Is Nothing) Then
            converter.Serial = "<license-serial>"
            converter.PreserveHyperlinks = True
            converter.OutputFormat = Global.SautinSoft.HtmlToRtf.eOutputFormat.Text
            Return converter.ConvertString(html)
        Else
            Return ""
        End If

    End Function

    Public Shared Function GetImages() As String()
        Dim images As String() = Nothing

        Dim templateImages As New List(Of String)

        templateImages.Add(".jpg")
        templateImages.Add(".jpeg")
        templateImages.Add(".gif")
        templateImages.Add(".png")

        Return images
    End Function

    Public Shared Function PrepareSaveHtmlBody(body As String) As String
        body = Regex.Replace(body, "\/disclaimerimage\.aspx\?filename\=", "images/", RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.Singleline)
        ' The URL prefix is matched in any case, so src="/disclaimerimage.aspx?filename=logo.png"
        ' becomes src="images/logo.png". The br replacement is case-sensitive and adds another
        ' line break each time the same body is prepared again.
        body = body.Replace("<br />", "<br />" + Environment.NewLine)
        Return body
    End Function

    Public Shared Function PrepareViewHtmlBody(body As String) As String
        ' Finds each quoted src value inside an img tag. Only values starting with images/ change,
        ' and all others are written back unchanged.
        Dim regExLink As New Regex("(?<=<img.*?src\=[\x27\x22])(?<Url>[^\x27\x22]*)(?=[\x27\x22])", RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.Singleline)
        Dim offset As Integer = 0
        For Each match As Match In regExLink.Matches(body)
            If (match.Success) Then
                Dim newLink As String = Regex.Replace(match.Value, "^images\/", "/disclaimerimage.aspx?filename=", RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.Singleline)
                Try
                    ' Replaces only the matched value at its own position in the body.
                    body = body.Remove(match.Index + offset, match.Length).Insert(match.Index + offset, newLink)
                    ' Matches were found in the original body, so each edit shifts later positions
                    ' by the change in length. For example, images/a.png (12 characters) becomes a
                    ' 36-character link, which adds 24 to the offset.
                    offset += newLink.Length - match.Length
                Catch ex As Exception

                End Try
            End If
        Next

        Return body
    End Function

End Class
