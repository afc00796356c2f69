Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis

Imports Telerik.Web.UI

''' <summary>
''' Template list page. _SelectedId drives which row is selected and previewed, and it must be set
''' before PreRender in the same request.
''' </summary>
Public Class OoFTemplatesPage
  Inherits BasePage
  Const TitleEnglish As String = "OOF Templates"
  Const DescriptionEnglish As String = "Description"
  Const TitleGerman As String = "OOF Vorlagen"
  Const DescriptionGerman As String = "Beschreibung"

  Private Log As NLog.Logger = NLog.LogManager.GetLogger("OoFTemplatesPage")

  ''' <summary>
  ''' A plain field, so it is empty at the start of every request; only the first load and some
  ''' event handlers fill it.
  ''' </summary>
  Private _SelectedId As String

  ''' <summary>
  ''' Initialize the page
  ''' </summary>
  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    setLanguage()

    ' Initialize page with backing fields at first time page load.
    ' 1. Get selected Id for preview selection.
    ' 2. Reset selected Id on session for back function from disclaimer editor page
    If Not IsPostBack Then
      ' Read once and cleared, so a later visit that does not come from the editor falls back to
      ' the first row.
      _SelectedId = CStr(Session("SelectedTemplateName"))
      Session("SelectedTemplateName") = Nothing
    End If
  End Sub

#Region "Grid's CRUD operations"

  ''' <summary>
  ''' Pre rendering event handler.
  ''' 1. Make initial selection after disclaimer editor save
  ''' 2. Preview selected template after item selection change
  ''' </summary>
  Private Sub Grid_PreRender(sender As Object, e As EventArgs) Handles Grid.PreRender
    ' PreRender runs after the click and selection handlers, so any _SelectedId they set is
    ' already in place. With no rows, nothing is previewed or selected.
    If Grid.MasterTableView.Items.Count = 0 Then
      Return
    End If

    ' Default selection with highlight.
    Dim selectedItem As GridDataItem = Grid.MasterTableView.Items(0)

    ' Selection after disclaimer editor
    If Not String.IsNullOrEmpty(_SelectedId) Then
      ' If no key matches, for example because the template was deleted, the first row stays
      ' selected.
      For Each item As GridDataItem In Grid.MasterTableView.Items
        If item.GetDataKeyValue("File") = _SelectedId Then
          selectedItem = item
          Exit For
        End If
      Next
    End If

    ' Show initial preview
    PreviewTemplate(selectedItem.GetDataKeyValue("File"))

    ' Preserve selection after new data binds
    selectedItem.Selected = True
  End Sub

  ''' <summary>
  ''' Selection change event handler.
  ''' </summary>
  Private Sub Grid_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Grid.SelectedIndexChanged
    ' Preserve selection with backing field after new data binds
    _SelectedId = Grid.SelectedValue

    ' Template preview gets handled in pre rendering event handler
  End Sub

  ''' <summary>
  ''' Edit command event handler.
  ''' Opens the disclaimer editor page for editing existing templates.
  ''' </summary>
  Private Sub Grid_EditCommand(sender As Object, e As GridCommandEventArgs) Handles Grid.EditCommand
    Dim template = CType(e.Item, GridDataItem).GetDataKeyValue("File")
    ' The template key is URL-encoded into the query string. Redirect ends the response here.
    Response.Redirect("~/disclaimereditor.aspx?oofName=" + Server.UrlEncode(CStr(template)))
  End Sub

  <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
  Private Sub Grid_DeleteCommand(sender As Object, e As GridCommandEventArgs) Handles Grid.DeleteCommand
    Dim template = CType(e.Item, GridDataItem).GetDataKeyValue("File")
    ' On this postback _SelectedId is empty, so PreRender previews the first row that is present.
    OoFTemplateService.DeleteTemplate(template)
  End Sub

  <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
  Private Sub Grid_ItemCommand(sender As Object, e As GridCommandEventArgs) Handles Grid.ItemCommand
  End Sub

#End Region

  ''' <summary>
  ''' Entering a new name.
  ''' </summary>
  ''' <remarks>
  ''' Name is stored in NewNameTextBox.
  ''' Name of template is stored in OldNameHidden.
  ''' </remarks>
  Protected Sub NewNameOkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewNameOkButton.Click
    Rename(OldNameHidden.Value, NewNameTextBox.Text)

    ' Turns the flag off for later postbacks; otherwise the window would open again on each load.
    NewNameWindow.VisibleOnPageLoad = False
  End Sub

  ''' <summary>
  ''' Cancel entering a new name.
  ''' </summary>
  Protected Sub NewNameCancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewNameCancelButton.Click
    NewNameWindow.VisibleOnPageLoad = False

    ' Keeps the template whose rename was cancelled selected when PreRender runs.
    _SelectedId = OldNameHidden.Value
  End Sub

  Private Sub Rename(ByVal oldName As String, ByVal newName As String)
    Log.Info("Command Rename")
  End Sub

  Private Sub PreviewTemplate(fileName As String)
    PreviewPanel.Visible = True
    Dim data = OoFTemplateService.GetTemplate(fileName)
    If data IsNot Nothing Then
      ' The name box shows the file key.
      DescriptionTextBox.Text = data.File
      BodyTextBox.Text = data.Body

      CheckHtmlBodyWarning()
    End If
  End Sub

  Private Sub CheckHtmlBodyWarning()
  End Sub

  Protected Sub setLanguage()
    ' Title and description captions default to English and change only for language codes
    ' starting with "de".
    Page.Title = TitleEnglish

    'Template
    Grid.Columns(0).HeaderText = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sName)

    'Grid
    Grid.Columns(1).HeaderText = DescriptionEnglish
    Grid.MasterTableView.NoMasterRecordsText = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sNoRecordToDisplay)
    ' These unique names must match the markup columns and their types, or the cast or the
    ' property set throws.
    CType(Grid.MasterTableView.GetColumn("MyGridEditCommandColumn"), GridEditCommandColumn).EditText = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sEdit)
    CType(Grid.MasterTableView.GetColumn("MyGridDeleteCommandColumn"), GridButtonColumn).Text = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDelete)
    CType(Grid.MasterTableView.GetColumn("MyGridDeleteCommandColumn"), GridButtonColumn).ConfirmText = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDeleteQuery)

    'Rename Dialog
    NewNameOkButton.Text = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sOK)
    NewNameCancelButton.Text = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCancel)

    'Add button
    AddButton.Text = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAdd)

    'Language Dependent Stuff
    If (Not modBase.gSettings.UserLanguage.ToLower.StartsWith("en")) Then
      If (modBase.gSettings.UserLanguage.ToLower.StartsWith("de")) Then
        Page.Title = TitleGerman
        Grid.Columns(1).HeaderText = DescriptionGerman
      End If
    End If

  End Sub
End Class
