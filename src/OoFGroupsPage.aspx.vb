Imports Telerik.Web.UI
Imports Newtonsoft.Json.Linq


''' <summary>
''' Page for Configuration of AD-Groups. 
''' </summary>
''' <remarks>
''' </remarks>
Public Class OoFGroupsPage
    Inherits BasePage

    ''' <summary>
    ''' Logger for this page: errors caught while building the edit form go here, and debug messages
    ''' mark the lazy template load.
    ''' </summary>
    Private Log As NLog.Logger = NLog.LogManager.GetLogger("OoFGroupsPage")
    ''' <summary>
    ''' Row index to highlight after an insert or update; null means no selection. It is set by the
    ''' command handlers and read in Grid_PreRender later in the same request, and since it is an
    ''' instance field it does not survive to the next postback.
    ''' </summary>
    Private _selectedIndex As Integer?

#Region "- Property"
#End Region



    ''' <summary>
    ''' Load Page: Verify the connection and load Data.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' A session without a selected user or without a mail address is sent back to logon.aspx;
        ' passing True ends the current response as part of the redirect.
        If gSettings.mySelected_user Is Nothing OrElse String.IsNullOrEmpty(gSettings.mySelected_user.Mail) Then
            Try
                Response.Redirect("logon.aspx", True)
            Catch ex As Exception
            End Try
        End If
        ' Runs on every load, postbacks included, so page and grid captions always follow the
        ' current user language.
        setLanguage()
        ' Only the first load binds explicitly; Rebind raises NeedDataSource. On postbacks the
        ' command handlers call Rebind where the grid must change.
        If Not (Page.IsPostBack) Then
            Grid.Rebind()
        End If
    End Sub

#Region "EventHandler"
    ''' <summary>
    ''' Event NeedDataSource the Grid
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Private Sub Grid_NeedDataSource(sender As Object, e As EventArgs) Handles Grid.NeedDataSource
        ' The list is read fresh on every bind, and its order gives the DataSetIndex that
        ' Grid_UpdateCommand later uses to find the edited group.
        Dim groups As List(Of GroupModel) = Services.GroupService.GetGroups
        Grid.DataSource = groups
    End Sub

    ''' <summary>
    ''' Applies the selection chosen by insert or update. The count check keeps the index inside the
    ''' rows the grid holds, e.g. index 5 with 5 items gives 5 &gt; 5 false, so nothing is selected.
    ''' </summary>
    Private Sub Grid_PreRender(sender As Object, e As EventArgs) Handles Grid.PreRender
        If _selectedIndex IsNot Nothing Then
            If Grid.MasterTableView.Items.Count > _selectedIndex.Value Then
                Grid.MasterTableView.Items(_selectedIndex.Value).Selected = True
            End If

        End If
    End Sub

    ''' <summary>
    '''  Event beim laden der Einzelnen DatenZeile
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Private Sub Grid_ItemDataBound(ByVal sender As Object, ByVal e As GridItemEventArgs) Handles Grid.ItemDataBound


        ' Only the edit or insert form is filled; plain data rows pass through untouched.
        If TypeOf e.Item Is GridEditableItem AndAlso e.Item.IsInEditMode Then
            Try
                ' The controls named SearchFor and ReplaceWith hold the priority and the template,
                ' as the assignments below show.
                Dim box As RadComboBox = DirectCast(e.Item.FindControl("VariableComboBox"), RadComboBox)
                Dim boxSearchFor As RadComboBox = DirectCast(e.Item.FindControl("SearchForComboBox"), RadComboBox)
                Dim boxReplacewith As RadComboBox = DirectCast(e.Item.FindControl("ReplaceWithComboBox"), RadComboBox)
                Dim checkBox As RadCheckBox = DirectCast(e.Item.FindControl("openEndCheckBox"), RadCheckBox)
                Dim data As New List(Of String)

                ' A blank entry stays as the only choice if there is no customer ID or reading the
                ' cache fails; once parsing succeeds it is replaced by the sorted names, and a
                ' failure inside the loop leaves the list empty.
                data.Add("")

                If gSettings.GlobalSettings IsNot Nothing AndAlso Not String.IsNullOrEmpty(gSettings.GlobalSettings.CustomerID) Then
                    Try
                    Dim sFile As String = PathHelper.GetGroupsCacheFileName(gSettings.GlobalSettings.CustomerID)
                    ' The customer ID minus its first character must be an integer, e.g. "C42"
                    ' gives 42; anything else throws and is logged by the inner Catch.
                    Dim customerId As Integer = CInt(gSettings.GlobalSettings.CustomerID.Substring(1))
                    Dim myJSON As JObject = CType(Newtonsoft.Json.JsonConvert.DeserializeObject(FileHelper.GetJsonFromFile(sFile, customerId)), JObject)
                    data.Clear()

                    Dim displayNames As New List(Of String)
                    ' The cached JSON must be an object with a "value" array whose entries each
                    ' carry a displayName.
                    For Each value As JToken In myJSON("value")
                        displayNames.Add(value("displayName").ToString)

                    Next
                    ' Sorted with the default string comparer before being offered in the group
                    ' combo box.
                    displayNames.Sort()
                    data.AddRange(displayNames)
                    Catch ex As Exception
                        Log.Error(ex.Message)
                    End Try

                End If


                ' Fixed priority choices; whatever text ends up in this box is converted with CInt
                ' when saving.
                Dim dataPrio As New List(Of String)

                dataPrio.Add("0")
                dataPrio.Add("10")
                dataPrio.Add("50")
                dataPrio.Add("100")

                Dim dataTemplates As New List(Of String)
                dataTemplates.Add("")

                ' Templates are fetched from the web service only while the shared list is empty
                ' and then kept in GlobalSettings for later binds.
                If gSettings.GlobalSettings.Templates.Count = 0 Then
                    Log.Debug("Grid_ItemDataBound: Init OOF Templates.")
                    gSettings.GlobalSettings.Templates = gSettings.cWS.Service_Template_List_All()
                    Log.Debug("Grid_ItemDataBound: Init OOF Templates. Done.")
                End If
                For iCnt As Integer = 0 To gSettings.GlobalSettings.Templates.Count - 1
                    dataTemplates.Add(gSettings.GlobalSettings.Templates.Item(iCnt))
                Next
                ' Only an existing row brings a GroupModel; for a new row the boxes keep empty
                ' text. The member access is late bound on the Object DataItem.
                If TypeOf e.Item.DataItem Is GroupModel Then
                    box.Text = e.Item.DataItem.GroupName
                    boxSearchFor.Text = e.Item.DataItem.Priority
                    boxReplacewith.Text = e.Item.DataItem.OOFTemplate
                    checkBox.Checked = e.Item.DataItem.openEnd

                End If

                ' The cast needs the grid's edit form item; any other editable item type throws
                ' and lands in the outer Catch, leaving the combo boxes unbound.
                With DirectCast(e.Item, GridEditFormItem)
                    DirectCast(.FindControl("UpdateButton"), RadButton).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSave)
                    DirectCast(.FindControl("CancelButton"), RadButton).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCancel)
                End With


                box.DataSource = data
                box.DataBind()
                boxSearchFor.DataSource = dataPrio
                boxSearchFor.DataBind()

                boxReplacewith.DataSource = dataTemplates
                boxReplacewith.DataBind()

            Catch ex As Exception
                Log.Error(ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Inserts by loading the full list, appending the new group and saving the whole list; CInt
    ''' throws on empty or non-numeric priority text.
    ''' </summary>
    Private Sub Grid_InsertCommand(sender As Object, e As GridCommandEventArgs) Handles Grid.InsertCommand
        Dim groups As List(Of GroupModel) = Services.GroupService.GetGroups
        Dim name As String = DirectCast(e.Item.FindControl("VariableComboBox"), RadComboBox).Text
        Dim priority As String = DirectCast(e.Item.FindControl("SearchForComboBox"), RadComboBox).Text
        Dim template As String = DirectCast(e.Item.FindControl("ReplaceWithComboBox"), RadComboBox).Text
        Dim openEndCheckBox As Boolean? = DirectCast(e.Item.FindControl("openEndCheckBox"), RadCheckBox).Checked

        groups.Add(New GroupModel With {
                       .Groupname = name,
                       .Priority = CInt(priority),
                       .OOFTemplate = template,
                       .openEnd = openEndCheckBox.Value
                   })

        Save_Groups(groups)
        ' The new group is last, e.g. 3 groups before the insert gives index 3.
        _selectedIndex = groups.Count - 1
    End Sub

    Private Sub Grid_EditCommand(ByVal sender As Object, ByVal e As GridCommandEventArgs) Handles Grid.EditCommand
        ' Closes any open insert form so only the edit form shows after the rebind.
        Grid.MasterTableView.IsItemInserted = False
        Grid.Rebind()
    End Sub

    Private Sub Grid_UpdateCommand(ByVal sender As Object, ByVal e As GridCommandEventArgs) Handles Grid.UpdateCommand
        Dim groups As List(Of GroupModel) = Services.GroupService.GetGroups()
        Dim name As String = DirectCast(e.Item.FindControl("VariableComboBox"), RadComboBox).Text
        Dim priority As String = DirectCast(e.Item.FindControl("SearchForComboBox"), RadComboBox).Text
        Dim template As String = DirectCast(e.Item.FindControl("ReplaceWithComboBox"), RadComboBox).Text
        Dim openEndCheckBox As Boolean? = DirectCast(e.Item.FindControl("openEndCheckBox"), RadCheckBox).Checked

        ' Depends on GetGroups returning the same order as at bind time, because DataSetIndex is a
        ' position in that list.
        Dim oldgroup As GroupModel = groups(e.Item.DataSetIndex)
        oldgroup.Groupname = name
        oldgroup.Priority = CInt(priority)
        oldgroup.OOFTemplate = template
        oldgroup.openEnd = openEndCheckBox.Value

        Save_Groups(groups)
        ' Keeps the edited row highlighted in PreRender.
        _selectedIndex = e.Item.DataSetIndex
    End Sub

    Private Sub Grid_DeleteCommand(ByVal sender As Object, ByVal e As GridCommandEventArgs) Handles Grid.DeleteCommand
        Dim groups As List(Of GroupModel) = Services.GroupService.GetGroups
        Dim item As GridDataItem = DirectCast(e.Item, GridDataItem)

        ' The group is found by the text of its GroupName cell; with duplicate names only the
        ' first match is removed, and with no match nothing is saved or rebound.
        Dim groupName As String = item("GroupName").Text
        Dim groupToDelete As GroupModel = groups.FirstOrDefault(Function(g) g.Groupname = groupName)

        If groupToDelete IsNot Nothing Then
            groups.Remove(groupToDelete)
            Save_Groups(groups)
            ' Closes open edit and insert forms so the rebind shows the list without the deleted
            ' row.
            Grid.EditIndexes.Clear()
            Grid.MasterTableView.IsItemInserted = False
            Grid.Rebind()
        End If

    End Sub
    Private Sub AddButton_Click(sender As Object, e As EventArgs) Handles AddButton.Click
        ' Any edit form is closed before the insert form opens, so only one form is shown at a
        ' time.
        Grid.EditIndexes.Clear()
        Grid.MasterTableView.IsItemInserted = True
        Grid.Rebind()
    End Sub

#End Region

    ''' <summary>
    ''' Language initialization for Page and Grid
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub setLanguage()

        ' Each caption is looked up in the string container for the current user language.
        Page.Title = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sConfigureGroupsAndPrio)
        AddButton.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAdd)
        DirectCast(Grid.MasterTableView.GetColumn("MyGridEditCommandColumn"), GridEditCommandColumn).EditText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sEdit)
        DirectCast(Grid.MasterTableView.GetColumn("MyGridDeleteCommandColumn"), GridButtonColumn).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDelete)
        DirectCast(Grid.MasterTableView.GetColumn("MyGridDeleteCommandColumn"), GridButtonColumn).ConfirmText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDeleteQuery)

        If gSettings.UserLanguage.ToLower.StartsWith("en") Then

        ElseIf gSettings.UserLanguage.ToLower.StartsWith("de") Then

        End If

    End Sub

    ''' <summary>
    ''' Saves the Groups
    ''' </summary>
    ''' <param name="vList"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Private Function Save_Groups(vList As List(Of GroupModel)) As Boolean
        ' The entire list is sent, not only the changed group.
        gSettings.cWS.Service_Group_Create(vList)

    End Function
#Region "GlobalError"

#End Region

End Class
