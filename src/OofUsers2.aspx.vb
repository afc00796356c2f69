Imports NLog
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

''' <summary>
''' Lets an administrator view and edit a list of user and group entries that is stored behind
''' gSettings.cWS, shown in a Telerik grid. Every change follows the same pattern. The handler reads
''' the whole list from the service, changes it in memory, and writes the entire list back through
''' Service_UsersTable_Create. Grid.Rebind then raises NeedDataSource, which reads the list again.
''' Entries are matched by Usr_id, compared case-insensitively. Groups are stored as entries whose
''' identity starts with "$MemberOf=". Page_Load sends a session that has no selected user with a
''' mail address to the logon page before any of this runs.
''' </summary>
Public Class OofUsers2Page
    Inherits BasePage
    ''' <summary>
    ''' NLog logger used by mapToUserTableReader and Grid_ItemDataBound to record exceptions that
    ''' they catch and do not rethrow.
    ''' </summary>
    Dim Log As Logger = LogManager.GetLogger("OofUsers2Page")

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A missing selected user, or one with an empty Mail, sends the request to logon.aspx;
        ' passing True to Redirect ends the response.
        If gSettings.mySelected_user Is Nothing OrElse String.IsNullOrEmpty(gSettings.mySelected_user.Mail) Then
            Try
                Response.Redirect("logon.aspx", True)
            Catch ex As Exception
            End Try
        End If

        ' Setup runs only on the first request: the warning panel starts hidden, texts are
        ' translated, and both combo boxes are filled with placeholder entries.
        If Not IsPostBack Then
            pnlWarning.Visible = False
            'Ensure that language has already been read
            setLanguage()
            ' Each placeholder is wrapped in angle brackets, and bnAddUser_Click rejects any text
            ' containing '<' or '>', so a placeholder can never be saved as a user. The third
            ' entry ends in "...>" and cbNewUser_SelectedIndexChanged recognises it by that exact
            ' text.
            Dim oList = New List(Of String)
            oList.Add("<" & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sUserName) & ">")
            oList.Add("<" & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sEMail) & ">")
            oList.Add("<" & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSelectUser) & "...>")
            cbNewUser.DataSource = oList
            cbNewUser.DataBind()
            Dim oGrpList = New List(Of String)
            oGrpList.Add("<Text>")
            cbNewGroup.DataSource = oGrpList
            cbNewGroup.DataBind()
            ' When the session holds a GALResponce value, the address chosen on the picker page is
            ' copied back from gSettings.SelectedEMailin_OofGalForm into the user combo.
            If Session("GALResponce") IsNot Nothing Then
                cbNewUser.Text = gSettings.SelectedEMailin_OofGalForm
            End If
        End If
    End Sub

    '---------------------------------------------------------------------------------------------------------------
    ' all Grid related controls & functions
    '---------------------------------------------------------------------------------------------------------------
    Private Sub Grid_NeedDataSource(sender As Object, e As EventArgs) Handles Grid.NeedDataSource
        ' Runs on every rebind, so the grid always shows the service's current list; the list is
        ' also stored in gSettings.GlobalSettings.UsersTable for other code that reads gSettings.
        gSettings.GlobalSettings.UsersTable = gSettings.cWS.Service_UsersTable_Read_All()

        Grid.DataSource = gSettings.GlobalSettings.UsersTable
    End Sub

    ''' <summary>
    ''' Builds an entry from the grid's insert form, fills in any missing identity fields, and
    ''' upserts it into a freshly read list. An existing entry with the same Usr_id is replaced
    ''' rather than rejected.
    ''' </summary>
    Private Sub Grid_InsertCommand(sender As Object, e As GridCommandEventArgs) Handles Grid.InsertCommand
        Dim oUsersTable = gSettings.cWS.Service_UsersTable_Read_All()
        Dim item As GridEditableItem = TryCast(e.Item, GridEditableItem)

        ' get changes from the grid
        Dim newValues As New Hashtable()
        ' ExtractValuesFromItem fills the Hashtable with the bound column values, keyed by field
        ' name, which is what mapToUserTableReader expects.
        e.Item.OwnerTableView.ExtractValuesFromItem(newValues, item)
        Dim jaUserTableReader As UsersTableReader = mapToUserTableReader(newValues)

        ' A group alias such as "$MemberOf=Sales" (any letter case) becomes both Username and
        ' Usr_id unchanged. Usr_id is then non-empty, so the directory lookup below is skipped.
        If (Not String.IsNullOrEmpty(jaUserTableReader.UserAlias) AndAlso
                jaUserTableReader.UserAlias.ToLower().StartsWith("$memberof=")) Then
            jaUserTableReader.Username = jaUserTableReader.UserAlias
            jaUserTableReader.Usr_id = jaUserTableReader.UserAlias
        End If

        If (String.IsNullOrEmpty(jaUserTableReader.Username)) Then
            jaUserTableReader.Username = jaUserTableReader.UserAlias
        End If

        ' The directory lookup runs only when there is no Usr_id but there is a Username to search
        ' by the sAMAccountName.
        If (String.IsNullOrEmpty(jaUserTableReader.Usr_id) AndAlso Not String.IsNullOrEmpty(jaUserTableReader.Username)) Then
            Dim oUser As OofUser = Nothing
            Try
                oUser = UserFromAnyWhere.Instance().GetUserBysAmAccountName(jaUserTableReader.Username)
            Catch ex As Exception
                ' A lookup failure abandons the insert: the message is flashed and the page is
                ' reloaded from scratch.
                FlashDanger(ex.Message)
                Response.Redirect("~/OofUsers2.aspx", True)
                Return
            End Try

            If Not oUser Is Nothing Then
                ' A found user supplies the canonical values: Login becomes Username and Mail
                ' becomes Usr_id. If nothing is found, Usr_id keeps whatever the form gave it.
                jaUserTableReader.Username = oUser.Login
                jaUserTableReader.Usr_id = oUser.Mail
            End If

            ' Language is defaulted to the current user's language only inside this lookup branch;
            ' an entry inserted with an explicit Usr_id keeps the language it was given.
            If (String.IsNullOrEmpty(jaUserTableReader.Language)) Then
                jaUserTableReader.Language = gSettings.UserLanguage
            End If
        End If

        If (String.IsNullOrEmpty(jaUserTableReader.UserAlias)) Then
            jaUserTableReader.UserAlias = jaUserTableReader.Username
        End If

        Dim orgItem = oUsersTable.Find(Function(tmpUtr) tmpUtr.Usr_id.ToLower() = jaUserTableReader.Usr_id.ToLower())
        If Not (orgItem Is Nothing) Then
            oUsersTable.Remove(orgItem)
        End If
        oUsersTable.Add(jaUserTableReader)

        ' The service receives the whole list, not a single row, so entries read earlier in this
        ' handler are written back as well.
        gSettings.cWS.Service_UsersTable_Create(oUsersTable)
        Grid.Rebind()

    End Sub


    ''' <summary>
    ''' Switching a row to edit mode closes any open insert form. Grid_ItemDataBound relies on
    ''' IsItemInserted being False to lock the identity fields.
    ''' </summary>
    Private Sub Grid_EditCommand(sender As Object, e As GridCommandEventArgs) Handles Grid.EditCommand
        Grid.MasterTableView.IsItemInserted = False
        Grid.Rebind()
    End Sub

    ''' <summary>
    ''' Copies the edit template's values onto the stored entry with the same Usr_id and writes the
    ''' full list back. The control IDs here must match those filled in Grid_ItemDataBound.
    ''' </summary>
    Private Sub Grid_UpdateCommand(sender As Object, e As GridCommandEventArgs) Handles Grid.UpdateCommand
        Dim oUsersTable = gSettings.cWS.Service_UsersTable_Read_All()

        ' Take the Edititemtemplate cell values
        Dim addUsr_id As RadTextBox = CType(e.Item.FindControl("addUsr_id"), RadTextBox)
        Dim addUsername As RadTextBox = CType(e.Item.FindControl("addUsername"), RadTextBox)
        Dim addUserAlias As RadTextBox = CType(e.Item.FindControl("addUserAlias"), RadTextBox)
        Dim addLanguage As RadTextBox = CType(e.Item.FindControl("addLanguage"), RadTextBox)
        Dim addShowOnlyThisGroup As RadTextBox = CType(e.Item.FindControl("addShowOnlyThisGroup"), RadTextBox)
        Dim addShowForwardPanel As RadCheckBox = CType(e.Item.FindControl("addShowForwardPanel"), RadCheckBox)
        Dim addShowDateButton As RadCheckBox = CType(e.Item.FindControl("addShowDateButton"), RadCheckBox)
        Dim addbUserIsAdmin As RadCheckBox = CType(e.Item.FindControl("addbUserIsAdmin"), RadCheckBox)

        ' Apply the update to the UsersTable
        Dim e_usrtbl = oUsersTable.Find(Function(v) v.Usr_id.ToLower() = addUsr_id.Text.ToLower())
        ' The entry is located by the addUsr_id text, which Grid_ItemDataBound disables in edit
        ' mode, so the key the row was opened with is also the key it is saved under.
        e_usrtbl.Usr_id = addUsr_id.Text
        e_usrtbl.Username = addUsername.Text
        e_usrtbl.UserAlias = addUserAlias.Text
        e_usrtbl.Language = addLanguage.Text
        e_usrtbl.ShowOnlyThisGrp = addShowOnlyThisGroup.Text
        ' RadCheckBox.Checked is a nullable Boolean, so .Value is read to store a plain Boolean.
        e_usrtbl.ShowForwardPanel = addShowForwardPanel.Checked.Value
        e_usrtbl.ShowDateButton = addShowDateButton.Checked.Value
        e_usrtbl.bUserIsAdmin = addbUserIsAdmin.Checked.Value

        ' The usertable overwrite method
        Dim orgItem = oUsersTable.Find(Function(v) v.Usr_id.ToLower() = e_usrtbl.Usr_id.ToLower())

        ' e_usrtbl is an element of oUsersTable, so the lookup just before this finds that same
        ' object. Removing and re-adding it moves the entry to the end of the list.
        If Not (orgItem Is Nothing) Then
            oUsersTable.Remove(orgItem)
        End If
        oUsersTable.Add(e_usrtbl)

        ' The whole list is written back and the grid rebound, which rereads it through
        ' NeedDataSource.
        gSettings.cWS.Service_UsersTable_Create(oUsersTable)
        Grid.Rebind()
    End Sub

    Private Sub Grid_DeleteCommand(sender As Object, e As GridCommandEventArgs) Handles Grid.DeleteCommand
        Dim item As GridDataItem = e.Item
        ' The key is taken from the rendered cell text of the Usr_id column, not from a data key.
        Dim delkey = item("Usr_id").Text
        ' An empty cell renders as "&nbsp;", so stripping it turns a blank key into an empty
        ' string before comparing.
        delkey = delkey.Replace("&nbsp;", "")

        Dim oUsersTable = gSettings.cWS.Service_UsersTable_Read_All()
        Dim gShowItem = oUsersTable.FirstOrDefault(Function(v) v.Usr_id.ToLower() = delkey.ToLower())
        ' Writing, clearing edit and insert state, and rebinding all happen only when a matching
        ' entry exists; an unknown key leaves everything as it was.
        If Not (gShowItem Is Nothing) Then
            oUsersTable.Remove(gShowItem)
            gSettings.cWS.Service_UsersTable_Create(oUsersTable)

            Grid.EditIndexes.Clear()
            Grid.MasterTableView.IsItemInserted = False
            Grid.Rebind()
        End If
    End Sub

    ''' <summary>
    ''' Adds a single user typed or picked in cbNewUser. Unlike Grid_InsertCommand, it refuses an
    ''' entry whose Usr_id already exists instead of overwriting it.
    ''' </summary>
    Private Sub bnAddUser_Click(sender As Object, e As EventArgs) Handles bnAddUser.Click
        'ommit all user or Group related checks, as e-mail could be send to not recognizable smtp address
        If (String.IsNullOrEmpty(cbNewUser.Text)) Then
            ' An empty entry shows a translated message both in the inline panel and as a flash
            ' message.
            Dim strMessage = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearchEmpty)
            ShowWarning(strMessage)
            FlashDanger(strMessage)
            Return
        Else
            ' This also catches the bracketed placeholder texts loaded in Page_Load. The message
            ' here is a fixed English string, not a translated one.
            If (cbNewUser.Text.Contains("<") Or cbNewUser.Text.Contains(">")) Then
                ShowWarning("Remove '<' and '>' inside User or Group")
                Return
            End If
        End If

        Dim oUsersTable = gSettings.cWS.Service_UsersTable_Read_All()
        Dim aUserTableReader As UsersTableReader = New UsersTableReader()
        aUserTableReader.Username = cbNewUser.Text


        If (String.IsNullOrEmpty(aUserTableReader.Username)) Then
            aUserTableReader.Username = aUserTableReader.UserAlias
        End If

        If (String.IsNullOrEmpty(aUserTableReader.Usr_id) AndAlso Not String.IsNullOrEmpty(aUserTableReader.Username)) Then
            Dim oUser As OofUser = Nothing
            Try
                ' Any exception from the directory lookup is reported as UserNotFound, whatever
                ' its cause.
                oUser = UserFromAnyWhere.Instance().GetUserBysAmAccountName(aUserTableReader.Username)
            Catch ex As Exception
                Dim strMessage = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.UserNotFound)
                ShowWarning(strMessage)
                FlashDanger(strMessage)
                Return
            End Try

            If Not oUser Is Nothing Then
                ' The mapping differs from Grid_InsertCommand: here sAMAccountName becomes
                ' Username, Mail becomes Usr_id and Login becomes UserAlias.
                aUserTableReader.Username = oUser.sAMAccountName
                aUserTableReader.Usr_id = oUser.Mail
                aUserTableReader.UserAlias = oUser.Login
            End If

            If (String.IsNullOrEmpty(aUserTableReader.Language)) Then
                aUserTableReader.Language = gSettings.UserLanguage
            End If
        End If

        ' If the lookup found no user, the alias falls back to the typed name.
        If (String.IsNullOrEmpty(aUserTableReader.UserAlias)) Then
            aUserTableReader.UserAlias = aUserTableReader.Username
        End If


        ' The duplicate check ignores case. An existing entry stops the add, and the grid is still
        ' rebound so the current list is shown.
        Dim orgItem = oUsersTable.Find(Function(tmpUtr) tmpUtr.Usr_id.ToLower() = aUserTableReader.Usr_id.ToLower())
        If (Not orgItem Is Nothing) Then
            Dim strMessage = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.UserAlreadyExists)
            ShowWarning(strMessage)
            FlashDanger(strMessage)
            Grid.Rebind()
            Return
        End If

        oUsersTable.Add(aUserTableReader)
        gSettings.cWS.Service_UsersTable_Create(oUsersTable)

        ' The combo is cleared only after a successful save, so rejected input stays available for
        ' correction.
        cbNewUser.Text = String.Empty
        Grid.Rebind()
    End Sub

    ''' <summary>
    ''' The panel is hidden again only on a first-time load in Page_Load, so once shown the warning
    ''' stays visible across later postbacks.
    ''' </summary>
    Private Sub ShowWarning(sText As String)
        Me.pnlWarning.Visible = True
        lblWarning.Text = sText
    End Sub

    ''' <summary>
    ''' Converts the Hashtable from ExtractValuesFromItem into a UsersTableReader. TryCast leaves a
    ''' string field as Nothing when its value is absent or not a string, while DirectCast throws on
    ''' a type mismatch. Any exception is logged and Nothing is returned.
    ''' </summary>
    Private Function mapToUserTableReader(values As Hashtable) As UsersTableReader
        Try
            Dim objutr As New UsersTableReader() With {
            .Usr_id = TryCast(values("Usr_id"), String),
            .Username = DirectCast(values("Username"), String),
            .UserAlias = TryCast(values("UserAlias"), String),
            .Language = TryCast(values("Language"), String),
            .ShowOnlyThisGrp = TryCast(values("ShowOnlyThisGrp"), String),
            .ShowDateButton = DirectCast(values("ShowDateButton"), Boolean),
            .ShowForwardPanel = DirectCast(values("ShowForwardPanel"), Boolean),
            .bUserIsAdmin = DirectCast(values("bUserIsAdmin"), Boolean)
}
            Return objutr
        Catch ex As Exception
            Log.Error("mapToUserTableReader: " + ex.Message)
            Return Nothing
        End Try
    End Function

    Private Sub Grid_ItemDataBound(sender As Object, e As GridItemEventArgs) Handles Grid.ItemDataBound
        ' Only forms in edit or insert mode are prepared; plain data rows pass through untouched.
        If TypeOf e.Item Is GridEditableItem AndAlso e.Item.IsInEditMode Then

            Try
                ' Set default values and load data for the EditTemplate within the Grid
                Dim addUsr_id As RadTextBox = CType(e.Item.FindControl("addUsr_id"), RadTextBox)
                Dim addUsername As RadTextBox = CType(e.Item.FindControl("addUsername"), RadTextBox)
                Dim addUserAlias As RadTextBox = CType(e.Item.FindControl("addUserAlias"), RadTextBox)
                Dim addLanguage As RadTextBox = CType(e.Item.FindControl("addLanguage"), RadTextBox)
                Dim addShowOnlyThisGroup As RadTextBox = CType(e.Item.FindControl("addShowOnlyThisGroup"), RadTextBox)
                Dim addShowForwardPanel As RadCheckBox = CType(e.Item.FindControl("addShowForwardPanel"), RadCheckBox)
                Dim addShowDateButton As RadCheckBox = CType(e.Item.FindControl("addShowDateButton"), RadCheckBox)
                Dim addbUserIsAdmin As RadCheckBox = CType(e.Item.FindControl("addbUserIsAdmin"), RadCheckBox)

                ' No Usr_id input can be allowed when we update the TableRow
                If (Not Grid.MasterTableView.IsItemInserted) Then
                    ' In update mode the identity fields are locked, because Grid_UpdateCommand
                    ' finds the stored entry by the addUsr_id text. In insert mode they stay
                    ' editable.
                    addUsr_id.Enabled = False
                    addUsername.Enabled = False
                    addUserAlias.Enabled = False
                End If

                ' Translate the buttons
                With DirectCast(e.Item, GridEditFormItem)
                    ' Buttons and labels inside the edit form are translated on every bind,
                    ' because setLanguage runs only on the first page load and does not reach
                    ' template controls.
                    CType(.FindControl("UpdateButton"), RadButton).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSave)
                    CType(.FindControl("CancelButton"), RadButton).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCancel)
                    ' Translate literal text fields
                    CType(.FindControl("lblUsr_id"), Label).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sItemId)
                    CType(.FindControl("lblUsername"), Label).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sUserHeader)
                    CType(.FindControl("lblAlias"), Label).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAlias)
                    CType(.FindControl("lblLanguage"), Label).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sLanguange)
                    CType(.FindControl("lblGroupname"), Label).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sGroupsToShow)
                    CType(.FindControl("lblShowForwardPanel"), Label).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sShowForwardPanel)
                    CType(.FindControl("lblShowDateButton"), Label).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sShowAppointmentPanel)
                    CType(.FindControl("lblbUserIsAdmin"), Label).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sUserIsAdmin)
                End With

                ' Data binding to the grid edit elements
                If (TypeOf (e.Item.DataItem) Is UsersTableReader) Then
                    ' DataItem is typed as Object, so these members are resolved by late binding,
                    ' which in Visual Basic ignores case (usr_id, userAlias). An insert form has
                    ' no UsersTableReader behind it, so its controls keep their template defaults.
                    addUsr_id.Text = e.Item.DataItem.usr_id
                    addUsername.Text = e.Item.DataItem.Username
                    addUserAlias.Text = e.Item.DataItem.userAlias
                    addLanguage.Text = e.Item.DataItem.Language
                    addShowOnlyThisGroup.Text = e.Item.DataItem.ShowOnlyThisGrp
                    addShowForwardPanel.Checked = e.Item.DataItem.ShowForwardPanel
                    addShowDateButton.Checked = e.Item.DataItem.ShowDateButton
                    addbUserIsAdmin.Checked = e.Item.DataItem.bUserIsAdmin
                End If
            Catch ex As Exception
                ' Any failure while finding or filling the controls is logged, and the form is
                ' still shown, possibly only partly filled.
                Log.Error(ex.Message)
            End Try
        End If
    End Sub

    Private Sub cbNewUser_SelectedIndexChanged(sender As Object, e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles cbNewUser.SelectedIndexChanged
        ' Matches the third placeholder, ignoring case: if the sSelectUser text were "Select
        ' user", the selected text "<Select User...>" would match.
        If (e.Text.ToLower() = "<" & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSelectUser).ToLower() & "...>") Then

            ' The session tells the picker page where to return to and sets GALUserValidation to
            ' False before leaving. Page_Load reads the chosen address back when the page is
            ' loaded again.
            Session("GALReturn") = "OofUsers2.aspx"
            Session("GALUserValidation") = False
            Response.Redirect("OofGal.aspx", True)
        End If
    End Sub

    ''' <summary>
    ''' Adds a group entry. "$MemberOf=" plus the entered text is used as Username, Usr_id and
    ''' UserAlias, with no directory lookup. For example, "Sales" gives "$MemberOf=Sales" in all
    ''' three fields.
    ''' </summary>
    Private Sub bnAddGroup_Click(sender As Object, e As EventArgs) Handles bnAddGroup.Click
        If (String.IsNullOrEmpty(cbNewGroup.Text)) Then
            Dim strMessage = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sGrpSearchEmpty)
            ShowWarning(strMessage)
            FlashDanger(strMessage)
            Return
        Else
            ' Angle brackets are rejected here, which also keeps the "<Text>" placeholder from
            ' being saved as a group.
            If (cbNewGroup.Text.Contains("<") Or cbNewGroup.Text.Contains(">")) Then
                Dim strMessage = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sInvalidSearchInput)
                ShowWarning(strMessage)
                FlashDanger(strMessage)
                Return
            End If
        End If

        Dim oUsersTable = gSettings.cWS.Service_UsersTable_Read_All()
        Dim aUserTableReader As UsersTableReader = New UsersTableReader()
        aUserTableReader.Username = "$MemberOf=" + cbNewGroup.Text


        If (String.IsNullOrEmpty(aUserTableReader.Username)) Then
            aUserTableReader.Username = aUserTableReader.UserAlias
        End If

        If (String.IsNullOrEmpty(aUserTableReader.Usr_id) AndAlso Not String.IsNullOrEmpty(aUserTableReader.Username)) Then
            ' Usr_id is taken directly from the prefixed name, so the duplicate check below
            ' compares "$MemberOf=..." keys.
            aUserTableReader.Usr_id = aUserTableReader.Username
            If (String.IsNullOrEmpty(aUserTableReader.Language)) Then
                aUserTableReader.Language = gSettings.UserLanguage
            End If
        End If

        If (String.IsNullOrEmpty(aUserTableReader.UserAlias)) Then
            aUserTableReader.UserAlias = aUserTableReader.Username
        End If

        ' The comparison ignores case, so "$memberof=sales" counts as the same group as
        ' "$MemberOf=Sales" and is refused.
        Dim orgItem = oUsersTable.Find(Function(tmpUtr) tmpUtr.Usr_id.ToLower() = aUserTableReader.Usr_id.ToLower())
        If Not (orgItem Is Nothing) Then
            Dim strMessage = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sGroupAlreadyExists)
            ShowWarning(strMessage)
            FlashDanger(strMessage)
            Return
        End If

        oUsersTable.Add(aUserTableReader)
        gSettings.cWS.Service_UsersTable_Create(oUsersTable)

        ' Unlike bnAddUser_Click, the group combo is not cleared after a successful add.
        Grid.Rebind()
    End Sub

    ''' <summary>
    ''' Translates the page title, the add buttons, the grid headers and the command columns;
    ''' Page_Load calls it once, on the first request.
    ''' </summary>
    Protected Sub setLanguage()
        ' Translate Headlines and all content objects inside
        Page.Title = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sUserEdit)
        bnAddUser.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sUserAdd)
        bnAddGroup.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sGroupAdd)
        ' Headers are assigned by column position, so indexes 0 to 7 must follow the order of the
        ' grid's columns in the markup.
        Grid.Columns(0).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sItemId)
        Grid.Columns(1).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sUserHeader)
        Grid.Columns(2).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAlias)
        Grid.Columns(3).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sLanguange)
        Grid.Columns(4).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sGroupsToShow)
        Grid.Columns(5).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sShowForwardPanel)
        Grid.Columns(6).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sShowAppointmentPanel)
        Grid.Columns(7).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sUserIsAdmin)

        ' The edit and delete command columns are found by their UniqueName; the delete column
        ' also gets a translated confirmation text.
        CType(Grid.MasterTableView.GetColumn("MyGridEditCommandColumn"), GridEditCommandColumn).EditText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sEdit)
        CType(Grid.MasterTableView.GetColumn("MyGridDeleteCommandColumn"), GridButtonColumn).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDelete)
        CType(Grid.MasterTableView.GetColumn("MyGridDeleteCommandColumn"), GridButtonColumn).ConfirmText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDeleteQuery)

        bnAddUser.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sUserAdd)
    End Sub

End Class
