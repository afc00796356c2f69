' The page edits an out-of-office HTML template named by the oofName query value. On first load it
' fills the body and a locked name from OoFTemplateService, then fills two combo boxes with
' auto-text variables read from language-specific XML files in a config folder. Save cleans the
' name, forces a ".htm" ending, stores the template, remembers the name in session and returns to
' the template list; Cancel returns without saving. A second page class turns off caching, maps a
' missing file to a 404 and ends its response.
Imports System.IO
Imports System.Xml
Imports System.Web.UI.WebControls
Imports System.Linq
Imports System.Web
Imports System.Web.Configuration
Imports System.Xml.Serialization
Imports galnetix.Models

Public Class DisclaimerEditor
    Inherits BasePage


    ''' <summary>
    ''' True when the query string has an oofName key at all, even "?oofName=" with an empty value.
    ''' </summary>
    Public ReadOnly Property IsOofEdit As Boolean
        Get
            Return Request.QueryString.AllKeys.Contains("oofName")
        End Get
    End Property


    ''' <summary>
    ''' Names are relative to the config folder; the _de files are chosen when UserLanguage starts
    ''' with "de", otherwise the _en files.
    ''' </summary>
    Private filename_de As String = "AutoText_de.xml"
    Private filename_en As String = "AutoText_en.xml"

    Private filename_oof_de As String = "AutoText_oof_de.xml"
    Private filename_oof_en As String = "AutoText_oof_en.xml"

    Private filename_standard_oof As String = "StandardText_oof.txt"


    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        CheckHtmlBodyWarning()
    End Sub

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        setLanguage()
        ' setLanguage has just reset the header to "New template"; a read-only name means an
        ' existing template is being edited, so the edit header is restored on postback.
        If IsPostBack AndAlso NameTextBox.ReadOnly Then PageHeaderLiteral.Text = "Edit template"

        ' Passing True ends the response, so nothing below runs without an oofName key.
        If Request.QueryString.Get("oofName") Is Nothing Then
            Response.Redirect("Default.aspx", True)
        End If

        ' ***** Init if not a postback *****
        If Not IsPostBack Then
            Dim rtv = CType(Me.Master.Master.FindControl("Content").FindControl("RadTreeView1"), Telerik.Web.UI.RadTreeView)

            StandardTextButton.Visible = False

            ' ----- Edit template -----
            Dim filename = Request.QueryString.Get("oofName")
            ' An empty name, or one GetTemplate cannot find, leaves the fields blank and the page
            ' acts as "New template".
            If Not String.IsNullOrEmpty(filename) Then
                Dim Template As TemplateModel = OoFTemplateService.GetTemplate(filename)
                If Template IsNot Nothing Then
                    PageHeaderLiteral.Text = "Edit template"

                    BodyTextBox.Text = OoFTemplateService.GetBodyPartFromHtmCode(Template.Body)
                    NameTextBox.Text = Template.File
                    ' Locking the name stops renaming and also marks edit mode for later
                    ' postbacks.
                    NameTextBox.ReadOnly = True
                End If
            End If

            bnConvert.Visible = False
            tbText.Visible = False
            StandardTextButton.Visible = True

            ' LoadAutoText clears both lists and adds the header items; LoadOofAutoText only
            ' appends. Calling them in this order puts the OOF entries after the general ones.
            LoadAutoText()
            If Me.IsOofEdit Then
                LoadOofAutoText()
            End If
        End If
    End Sub
    Sub LoadAutoText()
        Try

            ' file
            Dim filename As String = String.Empty
            filename = filename_en
            If gSettings.UserLanguage.ToLower.StartsWith("de") Then
                filename = filename_de
            End If

            Dim folder = System.IO.Path.Combine(WebConfigurationManager.AppSettings("SystemDriveForAzure"), "galveno-oof-config")
            If Not File.Exists(System.IO.Path.Combine(folder, filename)) Then Exit Sub
            ' The Finally below closes this stream even when deserialization throws, so a bad file
            ' does not stay locked.
            Dim fs As New FileStream(System.IO.Path.Combine(folder, filename), FileMode.Open)
            Dim x As New XmlSerializer(GetType(String()))


            ' read
            Dim AutoItems() As String = Nothing
            Try
                AutoItems = CType(x.Deserialize(fs), String())
            Finally
                ' close
                fs.Close()
            End Try

            ' load values in riches
            RadComboBox1.Items.Clear()
            RadComboBox2.Items.Clear()

            RadComboBox1.Items.Add("@@-Variable")
            RadComboBox2.Items.Add("##-Variable")

            If AutoItems.Length > 0 Then
                For Each a As String In AutoItems
                    Dim b As Boolean = False
                    If a.StartsWith("---") Then b = True
                    RadComboBox1.Items.Add(New Telerik.Web.UI.RadComboBoxItem(a) With {.IsSeparator = b})
                    RadComboBox2.Items.Add(New Telerik.Web.UI.RadComboBoxItem(a.Replace("@@", "##")) With {.IsSeparator = b})
                Next
            End If
            RadComboBox1.SelectedIndex = 0
            RadComboBox2.SelectedIndex = 0
        Catch ex As Exception
            NLog.LogManager.GetLogger("DisclaimerEditor").Error("Auto-text load error" & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Same file reading as LoadAutoText, but it neither clears the boxes nor adds a placeholder,
    ''' so it relies on LoadAutoText having run first.
    ''' </summary>
    Sub LoadOofAutoText()
        Try

            ' file
            Dim filename As String = String.Empty
            filename = filename_oof_en
            If gSettings.UserLanguage.ToLower.StartsWith("de") Then
                filename = filename_oof_de
            End If

            Dim folder = System.IO.Path.Combine(WebConfigurationManager.AppSettings("SystemDriveForAzure"), "galveno-oof-config")
            If Not File.Exists(System.IO.Path.Combine(folder, filename)) Then Exit Sub
            Dim fs As New FileStream(System.IO.Path.Combine(folder, filename), FileMode.Open)
            Dim x As New XmlSerializer(GetType(String()))


            ' read
            Dim AutoItems() As String = Nothing
            Try
                AutoItems = CType(x.Deserialize(fs), String())
            Finally
                ' close
                fs.Close()
            End Try

            If AutoItems.Length > 0 Then
                For Each a As String In AutoItems
                    Dim b As Boolean = False
                    If a.StartsWith("---") Then b = True
                    RadComboBox1.Items.Add(New Telerik.Web.UI.RadComboBoxItem(a) With {.IsSeparator = b})
                    RadComboBox2.Items.Add(New Telerik.Web.UI.RadComboBoxItem(a.Replace("@@", "##")) With {.IsSeparator = b})
                Next
            End If
        Catch ex As Exception
            NLog.LogManager.GetLogger("DisclaimerEditor").Error("OOF auto-text load error" & ex.ToString)
        End Try

    End Sub

    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        ' The cleaned name, with the ".htm" that SaveTemplate adds, is written back so the save,
        ' the session value and the redirect all use the same string.
        NameTextBox.Text = OoFTemplateService.CleanFilename(NameTextBox.Text)
        ' The ending is checked case-insensitively, so "Holiday" becomes "Holiday.htm" while
        ' "Away.HTM" is kept unchanged.
        If Not NameTextBox.Text.ToLower().EndsWith(".htm") Then NameTextBox.Text &= ".htm"

        ' The plain-text version from tbText is saved together with the HTML body.
        If OoFTemplateService.SaveTemplate(NameTextBox.Text, BodyTextBox.Text, tbText.Text) Then
            FlashSuccess("Template successfully saved")
            Session("SelectedTemplateName") = NameTextBox.Text

            Response.Redirect("~/OOFTemplates.aspx", True)
        Else
            FlashDanger("Error on save template")
        End If
    End Sub

    Public Property HtmlAutoFormat As Boolean = False

    ''' <summary>
    ''' When checked, the body is turned into its save form and the button shows the editor label.
    ''' When unchecked, it goes back to the view form. HtmlAutoFormat is set only in the checked
    ''' branch and is not cleared here.
    ''' </summary>
    Private Sub SourceButton_Click(sender As Object, e As EventArgs) Handles SourceButton.Click
        If Me.SourceButton.Checked Then
            Me.BodyTextBox.Text = OoFTemplateService.PrepareSaveHtmlBody(BodyTextBox.Text)
            Me.SourceButton.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sHTMEditor)
            Me.HtmlAutoFormat = True
        Else
            Me.BodyTextBox.Text = OoFTemplateService.PrepareViewHtmlBody(Me.BodyTextBox.Text)
            Me.SourceButton.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sHTMSource)
        End If
    End Sub

    ''' <summary>
    ''' Stores the name from the query string, not the text box, so the list reselects the template
    ''' that was opened.
    ''' </summary>
    Protected Sub CancelButton_Click(sender As Object, e As EventArgs) Handles CancelButton.Click
        Dim filename = Request.QueryString.Item("oofName")

        Session("SelectedTemplateName") = filename

        Response.Redirect("~/OOFTemplates.aspx")
    End Sub
    ''' <summary>
    ''' Any conversion error is swallowed and tbText is set to an empty string.
    ''' </summary>
    Private Sub bnConvert_Click(sender As Object, e As EventArgs) Handles bnConvert.Click

        Dim sText As String = ""
        Dim sTextHTM As String = Me.BodyTextBox.Text
        Try
            sText = OoFTemplateService.ConvertHtmlToTxt(sTextHTM)
        Catch ex As Exception

        End Try

        Me.tbText.Text = sText

    End Sub

    ''' <summary>
    ''' Only when oofName is present, and only if the standard file exists, the body is replaced
    ''' entirely by that file's text.
    ''' </summary>
    Private Sub StandardTextButton_Click(sender As Object, e As EventArgs) Handles StandardTextButton.Click
        If Me.IsOofEdit Then
            Dim standard_path = System.IO.Path.Combine(WebConfigurationManager.AppSettings("SystemDriveForAzure"), "galveno-oof-config")
            Dim full_standard_path = System.IO.Path.Combine(standard_path, filename_standard_oof)

            If File.Exists(full_standard_path) Then
                Me.BodyTextBox.Text = File.ReadAllText(full_standard_path)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Runs at the start of every load. It sets English texts first and then overrides them for
    ''' German. Any other language keeps the English texts.
    ''' </summary>
    Protected Sub setLanguage()
        NameRequiredFieldValidator.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.InputRequired)

        LiteralInsertuserdata.Text = "Insert user data:"
        SaveButton.Text = "Save"
        CancelButton.Text = "Cancel"
        bnConvert.Text = "Convert HTM - TXT"
        LiteralInfoOnNewDisclaimer.Text = "Create your own disclaimer or <a href=""/templates.aspx"">use one of our templates</a> to begin with."

        SourceButton.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sHTMSource)
        Me.Page.Title = "OOF Templates"
        PageHeaderLiteral.Text = "New template"
        NameTextBox.Attributes.Add("PlaceHolder", "Variable name")

        If Not gSettings.UserLanguage.ToLower.StartsWith("en") Then
            ' Every "de" value already passes the outer "not en" test, so only this inner check
            ' chooses German.
            If gSettings.UserLanguage.ToLower.StartsWith("de") Then
                LiteralInsertuserdata.Text = "Benutzerdaten einfügen:"
                SaveButton.Text = "Speichern"
                CancelButton.Text = "Abbrechen"
                bnConvert.Text = "Konvertiere HTM - TXT"
                LiteralInfoOnNewDisclaimer.Text = "Erstellen Sie Ihre eigene Vorlage mit dem Editor oder <a href=""/templates.aspx"">wählen Sie für den Anfang eine von uns erstellte Vorlage aus</a>."
                Me.Page.Title = "OOF Vorlagen"
                PageHeaderLiteral.Text = "New template"
                NameTextBox.Attributes.Add("PlaceHolder", "Variable Name")
            End If
        End If

    End Sub

    Private Sub RadComboBox1_SelectedIndexChanged(sender As Object, e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles RadComboBox1.SelectedIndexChanged, RadComboBox2.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Called at PreRender, after click handlers, so the panel reflects the final state of the
    ''' request. The panel is shown only when the list has entries; otherwise it is hidden and its
    ''' text is cleared.
    ''' </summary>
    Private Sub CheckHtmlBodyWarning()
        Dim sWarnings As New List(Of String)

        If sWarnings.Count > 0 Then
            BodyWarningPanel.Visible = True
            BodyWarningLiteral.Text = "TEST"

            Dim sCompleteWarning As String = String.Join("<br />", sWarnings)

        Else
            BodyWarningPanel.Visible = False
            BodyWarningLiteral.Text = ""
        End If
    End Sub
End Class

Public Class DisclaimerImagePage
    Inherits System.Web.UI.Page

    Private Log As NLog.Logger = NLog.LogManager.GetLogger("DisclaimerImagePage")

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Both no-cache and no-store are set, so browsers and proxies fetch the response again on
        ' every request.
        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        Response.Cache.SetNoStore()

        Try
            Dim filename = Request.QueryString("filename")
            String.IsNullOrEmpty(filename)
        Catch ex As Exception
            ' Only a missing file maps to 404. Other exceptions keep the default status and are
            ' logged at debug level.
            If TypeOf ex Is FileNotFoundException Then
                Response.StatusCode = 404
            End If
            Log.Debug("Disclaimer image error" & ex.ToString)
        End Try

        ' This runs after the Try on every path, so nothing else is written to the response once
        ' the page load has finished.
        Response.End()
    End Sub
End Class
