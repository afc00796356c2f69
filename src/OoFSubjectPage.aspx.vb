' Lets a user keep, for one language at a time, the list of subjects and categories stored in
' gSettings.GlobalSettings.DEFSubject_All_Languages, plus one default subject per language in
' DEFSubject. Page_Load reads the language from the session into sLanguage. Every grid event then
' works on copies returned by GetSubject, which also seeds three defaults when a language has none
' and refills cboDefaultSubject. Insert appends straight to the shared list. Update and delete
' rebuild the language's whole group by removing all its entries and appending the edited copy
' list. Every change is sent out through Save_Settings, which calls the web service for two fixed
' identifiers.
Imports Telerik.Web.UI
Imports System.Collections.Generic

Public Class OoFSubjectPage
    Inherits BasePage

    'Logger
    Private Log As NLog.Logger = NLog.LogManager.GetLogger("OoFSubjectPage")
    ''' <summary>
    ''' Lower-cased session language, set in Page_Load; each Recognition comparison lower-cases the
    ''' stored value so it matches this. While it is empty, GetSubject returns an empty list.
    ''' </summary>
    Private sLanguage As String = String.Empty

    ''' <summary>
    ''' Row for Grid_PreRender to select. Only Grid_UpdateCommand sets it, and as an instance field
    ''' it lasts for the current request only.
    ''' </summary>
    Private _selectedIndex As Integer?

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Runs before the session check, so captions are localized even on a request that is then
        ' redirected.
        setLanguage()

        ' if no language is selected redirect back to default page
        If Session("SubjectLanguage") Is Nothing Then
            ' Passing True ends the response, so the lines below never see a missing session
            ' value.
            Response.Redirect("Default.aspx", True)
        End If

        ' Lower-casing here lets later comparisons against Recognition.ToLower match however the
        ' session value was cased.
        sLanguage = Session("SubjectLanguage").ToString.ToLower

        ' On first load this forces NeedDataSource, so both the grid and cboDefaultSubject get
        ' filled.
        If Not IsPostBack Then Grid.Rebind()

    End Sub

    Private Sub Grid_NeedDataSource(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid.NeedDataSource
        Dim goRanges As List(Of clsSubject) = GetSubject()
        Grid.DataSource = goRanges
    End Sub

    Private Sub Grid_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid.PreRender
        ' The count check skips selection when the rebound grid has fewer rows than the stored
        ' index.
        If _selectedIndex.HasValue() AndAlso Grid.MasterTableView.Items.Count > _selectedIndex.Value Then
            Grid.MasterTableView.Items(_selectedIndex.Value).Selected = True
        End If
    End Sub

    Private Sub Grid_ItemDataBound(sender As Object, e As GridItemEventArgs) Handles Grid.ItemDataBound
        ' Only edit or insert forms need their buttons, labels and combo boxes set up; ordinary
        ' data rows are left alone.
        If TypeOf e.Item Is GridEditableItem AndAlso e.Item.IsInEditMode Then
            Try
                Dim SubjectComboBox As RadComboBox = DirectCast(e.Item.FindControl("SubjectComboBox"), RadComboBox)
                Dim CategoryComboBox As RadComboBox = DirectCast(e.Item.FindControl("CategoryComboBox"), RadComboBox)

                With DirectCast(e.Item, GridEditFormItem)
                    DirectCast(.FindControl("UpdateButton"), RadButton).Text = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSave)
                    DirectCast(.FindControl("CancelButton"), RadButton).Text = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCancel)
                    DirectCast(.FindControl("SubjectLabel"), Label).Text = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSubject)
                    DirectCast(.FindControl("CategoryLabel"), Label).Text = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCategory)

                    ' DataItem is read late-bound. When it is not a clsSubject, the combo boxes
                    ' keep whatever text they already have.
                    If TypeOf e.Item.DataItem Is clsSubject Then
                        SubjectComboBox.Text = e.Item.DataItem.Subject
                        CategoryComboBox.Text = e.Item.DataItem.Category
                    End If
                End With
            Catch ex As Exception
                ' Only the message is logged, and the form is still shown with whatever was set
                ' before the failure.
                Log.Error(ex.Message)
            End Try
        End If
    End Sub

    Private Sub Grid_InsertCommand(ByVal sender As Object, ByVal e As GridCommandEventArgs) Handles Grid.InsertCommand
        Dim SubjectComboBox As RadComboBox = DirectCast(e.Item.FindControl("SubjectComboBox"), RadComboBox)
        Dim CategoryComboBox As RadComboBox = DirectCast(e.Item.FindControl("CategoryComboBox"), RadComboBox)

        Dim oItem As New clsSubject
        ' Recognition takes the lower-cased language, so GetSubject finds the new entry on the
        ' next bind.
        oItem.Recognition = sLanguage
        oItem.Subject = SubjectComboBox.Text
        oItem.Category = CategoryComboBox.Text

        ' Appended straight to the shared list with no duplicate check, so two inserts of the same
        ' subject give two entries.
        gSettings.GlobalSettings.DEFSubject_All_Languages.Add(oItem)
        Save_Settings()

    End Sub

    Private Sub Grid_EditCommand(ByVal sender As Object, ByVal e As GridCommandEventArgs) Handles Grid.EditCommand
        Dim olditem As GridDataItem = DirectCast(e.Item, GridDataItem)
        ' The rendered cell text, which is '&nbsp;' for an empty subject; Grid_UpdateCommand
        ' strips that before matching.
        Dim name As String = olditem("Subject").Text

        ' Kept in session because the update arrives on a later postback, after the edited text
        ' has replaced the original.
        Session("EditSubject") = name
        ' Closes any open insert form so that only the edit form is shown.
        Grid.MasterTableView.IsItemInserted = False
        Grid.Rebind()
    End Sub

    Private Sub Grid_UpdateCommand(ByVal sender As Object, ByVal e As GridCommandEventArgs) Handles Grid.UpdateCommand

        Dim goSubject As List(Of clsSubject) = GetSubject()
        Dim SubjectComboBox As RadComboBox = DirectCast(e.Item.FindControl("SubjectComboBox"), RadComboBox)
        Dim CategoryComboBox As RadComboBox = DirectCast(e.Item.FindControl("CategoryComboBox"), RadComboBox)

        If Session("EditSubject") IsNot Nothing Then
            Dim name As String = CStr(Session("EditSubject"))
            If Not String.IsNullOrEmpty(name) Then
                ' The copy at the edited row's position. It is changed in place and appended again
                ' below, so after the removal the edited entry ends up last in the list.
                Dim oNewSubject As clsSubject = goSubject(e.Item.DataSetIndex)

                For i As Integer = 0 To goSubject.Count - 1
                    ' Matches the first copy whose subject equals the text stored by
                    ' Grid_EditCommand. Clearing the session value means a repeated update without
                    ' a new edit does nothing.
                    If goSubject.Item(i).Subject = name.Replace("&nbsp;", "") Then
                        goSubject.RemoveAt(i)
                        Session("EditSubject") = Nothing
                        Exit For
                    End If
                Next

                oNewSubject.Recognition = sLanguage
                oNewSubject.Subject = SubjectComboBox.Text
                oNewSubject.Category = CategoryComboBox.Text

                goSubject.Add(oNewSubject)

                ' remove old language group
remove_next:
                ' The For bound is fixed when the loop starts, so after each RemoveAt the loop
                ' restarts from 0 through GoTo. Example with [de A, en B, de C] and sLanguage
                ' "de": remove index 0, restart on [en B, de C], remove index 1, restart on [en
                ' B], no match, done.
                For i As Integer = 0 To modBase.gSettings.GlobalSettings.DEFSubject_All_Languages.Count - 1
                    If modBase.gSettings.GlobalSettings.DEFSubject_All_Languages(i).Recognition.ToLower = sLanguage Then
                        modBase.gSettings.GlobalSettings.DEFSubject_All_Languages.RemoveAt(i)
                        GoTo remove_next
                    End If
                Next

                ' The rebuilt group is appended, so this language's entries move to the end of the
                ' shared list, in the order of goSubject.
                modBase.gSettings.GlobalSettings.DEFSubject_All_Languages.AddRange(goSubject)
                Save_Settings()

                ' Read in Grid_PreRender to reselect the row at its new position at the end of the list.
                _selectedIndex = goSubject.Count - 1
            End If

        End If

    End Sub

    Private Sub Grid_DeleteCommand(ByVal sender As Object, ByVal e As GridCommandEventArgs) Handles Grid.DeleteCommand

        Dim goSubject As List(Of clsSubject) = GetSubject()
        Dim olditem As GridDataItem = DirectCast(e.Item, GridDataItem)

        Dim sSubject As String = olditem("Subject").Text
        ' An empty subject cell renders as "&nbsp;"; stripping it lets the text match Subject =
        ' "".
        sSubject = sSubject.Replace("&nbsp;", "")


        ' Only the first entry with this subject is removed, so duplicates need one delete each.
        Dim oDeleteSubject As clsSubject = goSubject.FirstOrDefault(Function(v) v.Subject = sSubject)

        ' With no match, nothing is saved and the grid is not rebound.
        If oDeleteSubject IsNot Nothing Then

            goSubject.Remove(oDeleteSubject)

            ' remove old language group
remove_next:
            ' Same restart-from-zero removal as in Grid_UpdateCommand, needed because the list
            ' shrinks while the loop's bound stays fixed.
            For i As Integer = 0 To modBase.gSettings.GlobalSettings.DEFSubject_All_Languages.Count - 1
                If modBase.gSettings.GlobalSettings.DEFSubject_All_Languages(i).Recognition.ToLower = sLanguage Then
                    modBase.gSettings.GlobalSettings.DEFSubject_All_Languages.RemoveAt(i)
                    GoTo remove_next
                End If
            Next

            modBase.gSettings.GlobalSettings.DEFSubject_All_Languages.AddRange(goSubject)
            Save_Settings()

            ' Closes any edit or insert form before rebinding, so the grid shows the list without
            ' the deleted row.
            Grid.EditIndexes.Clear()
            Grid.MasterTableView.IsItemInserted = False
            Grid.Rebind()

        End If

    End Sub


    Private Sub AddButton_Click(sender As Object, e As EventArgs) Handles AddButton.Click
        Grid.EditIndexes.Clear()
        ' Opens the insert form and closes edit forms; Grid_InsertCommand later reads its combo
        ' boxes.
        Grid.MasterTableView.IsItemInserted = True
        Grid.Rebind()
    End Sub
    Protected Sub setLanguage()
        ' Captions come from the language strings for the user's language, not from sLanguage, so
        ' the UI language and the edited subject language can differ.
        Page.Title = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSubject)

        Me.AddButton.Text = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAdd)

        ' Assumes the first two grid columns are Subject and Category, in that order.
        Grid.Columns(0).HeaderText = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSubject)
        Grid.Columns(1).HeaderText = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCategory)
        TryCast(Me.Grid.MasterTableView.GetColumn("MyGridEditCommandColumn"), GridEditCommandColumn).EditText = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sEdit)
        TryCast(Me.Grid.MasterTableView.GetColumn("MyGridDeleteCommandColumn"), GridButtonColumn).Text = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDelete)
        TryCast(Me.Grid.MasterTableView.GetColumn("MyGridDeleteCommandColumn"), GridButtonColumn).ConfirmText = modBase.clr(modBase.gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDeleteQuery)

        ' Deutsch?
        If modBase.gSettings.UserLanguage.ToLower.StartsWith("en") Then

        ElseIf modBase.gSettings.UserLanguage.ToLower.StartsWith("de") Then

        Else

        End If

    End Sub

    Private Function GetSubject() As List(Of clsSubject)

        Dim oNewSubject As New List(Of clsSubject)
        Dim bExist As Boolean = False

        ' Without a language, nothing is copied and cboDefaultSubject is left untouched.
        If String.IsNullOrEmpty(sLanguage) Then
            Return oNewSubject
        End If


        ' add standard if no language settings exist

        For i As Integer = 0 To modBase.gSettings.GlobalSettings.DEFSubject_All_Languages.Count - 1
            If modBase.gSettings.GlobalSettings.DEFSubject_All_Languages(i).Recognition.ToLower = sLanguage Then
                bExist = True
                Exit For
            End If
        Next

        ' Seeds three English subjects into the shared list when the language has none and the
        ' startup language is neither German nor English. They are not saved here, only with the
        ' next Save_Settings.
        If Not bExist AndAlso Not mySettingsOof.INI_StartUpLanguage.ToLower.StartsWith("de") AndAlso Not mySettingsOof.INI_StartUpLanguage.ToLower.StartsWith("en") Then
            Dim oItem As New clsSubject
            oItem.Recognition = sLanguage
            oItem.Subject = "Out of office"
            oItem.Category = String.Empty
            modBase.gSettings.GlobalSettings.DEFSubject_All_Languages.Add(oItem)

            oItem = New clsSubject
            oItem.Recognition = sLanguage
            oItem.Subject = "On course"
            oItem.Category = String.Empty
            modBase.gSettings.GlobalSettings.DEFSubject_All_Languages.Add(oItem)

            oItem = New clsSubject
            oItem.Recognition = sLanguage
            oItem.Subject = "On Holiday"
            oItem.Category = String.Empty
            modBase.gSettings.GlobalSettings.DEFSubject_All_Languages.Add(oItem)
        End If



        ' Any exception ends the copy early, and the list collected so far is returned without
        ' logging.
        Try

            ' Returns copies, so changes to returned items do not reach the shared entries. Each
            ' call refills cboDefaultSubject.Items from scratch.
            cboDefaultSubject.Items.Clear()
            For i As Integer = 0 To modBase.gSettings.GlobalSettings.DEFSubject_All_Languages.Count - 1
                If modBase.gSettings.GlobalSettings.DEFSubject_All_Languages(i).Recognition.ToLower = sLanguage Then
                    Dim oItem As New clsSubject
                    oItem.Recognition = sLanguage
                    oItem.Subject = modBase.gSettings.GlobalSettings.DEFSubject_All_Languages(i).Subject
                    oItem.Category = modBase.gSettings.GlobalSettings.DEFSubject_All_Languages(i).Category
                    oNewSubject.Add(oItem)
                    cboDefaultSubject.Items.Add(modBase.gSettings.GlobalSettings.DEFSubject_All_Languages(i).Subject)
                End If
            Next

            ' set default
            For i As Integer = 0 To modBase.gSettings.GlobalSettings.DEFSubject.Count - 1
                ' If several defaults match the language, the last one's subject wins.
                If modBase.gSettings.GlobalSettings.DEFSubject(i).Recognition.ToLower = sLanguage Then

                    cboDefaultSubject.Text = modBase.gSettings.GlobalSettings.DEFSubject(i).Subject
                End If
            Next

        Catch ex As Exception

        End Try


        Return oNewSubject

    End Function

    Private Function Save_Settings() As Boolean

        Dim bResult As Boolean

        ' Creates the web-service client once and keeps it on gSettings for later saves.
        If gSettings.cWS Is Nothing Then
            gSettings.cWS = New clsWebService(gSettings.GlobalSettings, False)
        End If

        ' The same global settings are written for two fixed identifiers, a backup one first and
        ' then the main one.
        gSettings.cWS.Service_Settings_Create("_ci-oof-service_backup@defaultdomain.com")
        gSettings.cWS.Service_Settings_Create("_ci-oof-service@defaultdomain.com")

        Return bResult
    End Function


    Private Sub bnDefaultOK_Click(sender As Object, e As EventArgs) Handles bnDefaultOK.Click

        ' all global
        Dim bSave As Boolean = False

        ' Every default entry for the language gets the combo box text; bSave only records whether
        ' one existed.
        For i As Integer = 0 To modBase.gSettings.GlobalSettings.DEFSubject.Count - 1
            If modBase.gSettings.GlobalSettings.DEFSubject(i).Recognition.ToLower = sLanguage.ToLower Then
                modBase.gSettings.GlobalSettings.DEFSubject(i).Subject = cboDefaultSubject.Text
                bSave = True
            End If
        Next

        ' No default exists for this language yet, so one is added with an empty category.
        If Not bSave Then
            ' add
            Dim oNewSubject As New clsSubject
            oNewSubject.Recognition = sLanguage.ToLower
            oNewSubject.Subject = cboDefaultSubject.Text
            oNewSubject.Category = String.Empty
            modBase.gSettings.GlobalSettings.DEFSubject.Add(oNewSubject)
        End If

        Save_Settings()

    End Sub
End Class
