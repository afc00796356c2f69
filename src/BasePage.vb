' Base page for the application's web pages. During init it reads the configuration XML once,
' resolves the request's language, caches its string container, and then tags log entries with the
' session ID. On load it writes the selected user's mail into the top navigation of the outer
' master page. The Flash helpers store one message and its type in the session, where the
' FlashMessage control shows and clears them, so a later call in the same request replaces an
' earlier one.
Imports System.Configuration
Imports System.Web

Public Class BasePage
    Inherits System.Web.UI.Page

    Private Log As NLog.Logger = NLog.LogManager.GetLogger("BasePage")
    Private _localCloud As String = "http://localhost:49646/"
    Private _mainCloud As String = "https://cloud.example/"

    Protected Overrides Sub OnInit(e As EventArgs)
        MyBase.OnInit(e)

        ' Runs before the session ID goes into the logging context, so entries logged while
        ' resolving the language carry no ProcessId. Any exception while reading the session, for
        ' example when no session is available, is ignored.
        initUserLanguage()
        Try
            If (Not String.IsNullOrEmpty(HttpContext.Current.Session.SessionID())) Then
                NLog.MappedDiagnosticsContext.Set("ProcessId", HttpContext.Current.Session.SessionID())
            End If
        Catch ex As Exception

        End Try


    End Sub
    Protected Overrides Sub OnUnload(e As EventArgs)
        MyBase.OnUnload(e)

    End Sub

    Public Sub FlashSuccess(ByVal message As String)
        Me.SetFlash(message, "success")
    End Sub

    Public Sub FlashDanger(ByVal message As String)
        Me.SetFlash(message, "danger")
    End Sub

    Public Sub FlashInfo(ByVal message As String)
        Me.SetFlash(message, "info")
    End Sub

    Public Sub FlashWarning(ByVal message As String)
        Me.SetFlash(message, "warning")
    End Sub

    ''' <summary>
    ''' The four Flash methods differ only in the type string, which FlashMessage turns into a CSS
    ''' class such as flash-danger; it is overridable so a derived page can store messages
    ''' differently.
    ''' </summary>
    Protected Overridable Sub SetFlash(ByVal [message] As String, ByVal flashtype As String)
        Session.Item("flashmessage") = [message]
        Session.Item("flashtype") = flashtype
    End Sub

    Private Sub BasePage_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit
    End Sub
    Protected ReadOnly Property CloudEndpoint As String
        Get
            If (isLocal = False) Then
                Return _mainCloud
            Else
                Return _localCloud
            End If
        End Get
    End Property

    ''' <summary>
    ''' Needs a master page that itself has a master. The menu is found as Content, then
    ''' topNavigation, and its node with text loggedInUser gets the mail with any [name]| removed. A
    ''' missing control, another control type or a missing node throws, and the exception is
    ''' ignored, so the menu keeps its old text.
    ''' </summary>
    Private Sub BasePage_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            If (Not Me.Master.Master Is Nothing AndAlso Not gSettings.mySelected_user Is Nothing AndAlso Not gSettings.mySelected_user.Mail Is Nothing) Then
                CType(Me.Master.Master.FindControl("Content").FindControl("topNavigation"), Telerik.Web.UI.RadNavigation).FindNodeByText("loggedInUser").Text = gSettings.mySelected_user.Mail.Replace("[name]|", "")
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads the XML only while gSettings.XmlFilePath is unset. An empty configured path or a
    ''' missing file returns before any language is resolved and leaves the path unset, so the next
    ''' page tries again.
    ''' </summary>
    Private Sub initUserLanguage()
        ' see "modBase.initUserLanguage"

        ' App_Data/Ci-oof.xml
        If (gSettings.XmlFilePath Is Nothing) Then
            Dim xmlPath As String = ConfigurationManager.AppSettings("XmlFilePath")

            If (String.IsNullOrEmpty(xmlPath)) Then
                Log.Error(": logon.aspx Page_Load: Configuration file path is empty. Set path in web.config.")
                Exit Sub
            Else
                If Not IO.File.Exists(xmlPath) Then
                    Log.Error(": logon.aspx Page_Load: Configuration file galveno-oof.xml not found at: " & xmlPath & " - exit here.")
                    Exit Sub
                End If

                If (Not modBase.mySettingsOof Is Nothing) Then modBase.mySettingsOof.INI_DefineLanguage.Clear()

                Log.Debug("logon.aspx Page_Load: Read galveno-oof.xml from: " & xmlPath)
                ' read config data
                modBase.mySettingsOof = clsOoFXML.XMLReaderOof(xmlPath)
                ' save the path of conig data
                gSettings.XmlFilePath = xmlPath
            End If
        End If

        ' read the clr file
        Dim udir As String = gSettings.XmlFilePath
        ' Keeps the folder part including the last backslash: C:\data\app.xml gives C:\data\, and
        ' a path without any backslash gives an empty string.
        udir = udir.Substring(0, udir.LastIndexOf("\") + 1)
        Dim lang As String = String.Empty
        lang = getUserLanguageCode(Request, Response)
        If (clr Is Nothing) Then
            clr = New SortedList(Of String, clsLanguageStringContainer)
        End If
        ' Each language code gets one container. If building or adding it throws, the error is
        ' logged at debug level and the code stays absent, so a later request tries again.
        If (Not clr.ContainsKey(lang)) Then
            Try
                clr.Add(lang, New clsLanguageStringContainer(udir, lang))
            Catch ex As Exception
                Log.Debug("initUserLanguage clr.add: " & ex.Message)
            End Try
        End If
        ' load form language file
        If (Not lang.ToLower().StartsWith("de")) AndAlso (Not lang.ToLower().StartsWith("en")) AndAlso (FormLanguageList Is Nothing) Then
            ' Only for codes starting with neither de nor en, and only while FormLanguageList is
            ' unset: code fr reads fr-base.xml from the same folder.
            Dim langFile As String = udir & lang & "-base.xml"
            If Not LoadFormLanguage(langFile) Then
                Log.Error("Language file " & langFile & " not found.")
            End If
        End If
        gSettings.UserLanguage = lang
    End Sub

    ''' <summary>
    ''' UserLanguage must already be set, as initUserLanguage does at its end. Any code starting
    ''' with de in any case, such as de-AT, gives de.
    ''' </summary>
    Public Shared Function GetTinyMceLang() As String
        If (gSettings.UserLanguage.ToLower().StartsWith("de")) Then
            Return "de"
        End If
        Return ""
    End Function

End Class
