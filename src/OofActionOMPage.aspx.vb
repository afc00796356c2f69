Imports System.Net.Mail

Imports OOF_BL
Imports OOF_BL.Language

Imports Telerik.Web
Imports Telerik.Web.UI

Imports System.ServiceModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.UI.WebControls

Imports Independentsoft.Exchange
Imports System.Configuration

''' <summary>
''' Lets the person working on a selected user's mailbox switch to another mailbox, picked either
''' from that user's delegates or, in master sessions, from a global address list search. Page_Load
''' sends callers without a selected user back to Default.aspx, sets all captions through
''' setLanguage and, on first load only, chooses the visible panel through CheckView. A row click
''' stores its email_Adress value in gSettings.SelectedEMailin_OM, and each grid's PreRender handler
''' rebinds and reselects the row with that value, enabling Apply only on a match. The Apply
''' handlers look the user up, keep the first replaced user in Save_mySelectedUser, swap
''' gSettings.mySelected_user and redirect, while the Cancel handlers restore the kept user. Session
''' keys isMaster, ViewOMMaster and SearchResult carry the view mode and the search table across
''' postbacks.
''' </summary>
Public Class OofActionOMPage
    Inherits BasePage

    ''' <summary>
    ''' One named logger shared by all handlers; most failures on this page are logged here rather
    ''' than shown.
    ''' </summary>
    Dim Log As NLog.Logger = NLog.LogManager.GetLogger("OofActionOMPage")

    ''' <summary>
    ''' Timing fields live only for one request because a new page instance is built each time;
    ''' DisplayGALUSers resets startTime only when it actually searches, otherwise the span runs
    ''' from page construction.
    ''' </summary>
    Dim startTime As DateTime = DateTime.Now
    Dim EndTime As DateTime = DateTime.Now
    Dim elapsedTicks As Long = 0
    Dim elapsedSpan As TimeSpan

#Region "Page Load"

    ''' <summary>
    ''' Runs on every request, postbacks included, before any click handler.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Redirect with True ends the response, so everything below may assume mySelected_user is
        ' set.
        If gSettings.mySelected_user Is Nothing Then
            Response.Redirect("Default.aspx", True)
        End If

        ' The warning panel is hidden again on each request, so a ShowWarning message lasts for
        ' exactly one response.
        pnlWarning.Visible = False
        ' Captions are rebuilt on every request; this also resets lblInfo to the two-character
        ' hint, which SelectUser later shows as its warning.
        setLanguage()

        If Not IsPostBack Then
            ' A missing isMaster key is treated as a standard user.
            If Session("isMaster") Is Nothing Then
                Session("isMaster") = False 'new user
            End If

            ' On postbacks the panel choice is kept from view state unless bnViewUser or
            ' bnViewAdmin call CheckView again.
            CheckView()
        End If
    End Sub

    ''' <summary>
    ''' Chooses between three layouts: master in address-list mode, master in delegate mode, and
    ''' standard user who only sees delegates and no switch buttons.
    ''' </summary>
    Private Sub CheckView()

        'Master er alle ändern
        If CBool(Session("isMaster")) Then

            ' A master session with no stored mode starts in address-list mode.
            If Session("ViewOMMaster") Is Nothing Then
                Session("ViewOMMaster") = True
            End If

            If CBool(Session("ViewOMMaster")) Then
                pnlGlobalAdressList.Visible = True
                pnlUser.Visible = False
                bnViewAdmin.Visible = False
                bnViewUser.Visible = True

                ' The optional setting visibleDelegateButtonOM, when present and false, hides the
                ' button that switches a master to the delegate list; CBool throws if its text is
                ' not a boolean.
                If Not System.Configuration.ConfigurationManager.AppSettings("visibleDelegateButtonOM") Is Nothing Then
                    If CBool(System.Configuration.ConfigurationManager.AppSettings("visibleDelegateButtonOM")) = False Then
                        bnViewUser.Visible = False
                    End If
                End If
                ' Apply stays disabled until the address-list grid already holds rows;
                ' gvGalUser_PreRender recomputes it from the selection.
                btnAccept1.Enabled = gvGalUser.Items.Count > 0
                Session("ViewOMMaster") = True
            Else
                pnlGlobalAdressList.Visible = False
                pnlUser.Visible = True
                bnViewAdmin.Visible = True
                bnViewUser.Visible = False

                If Not System.Configuration.ConfigurationManager.AppSettings("visibleDelegateButtonOM") Is Nothing Then
                    If CBool(System.Configuration.ConfigurationManager.AppSettings("visibleDelegateButtonOM")) = False Then
                        bnViewUser.Visible = False
                    End If
                End If
                Session("ViewOMMaster") = False
            End If

            'Standard User
        Else
            ' Standard users get the delegate panel with both mode buttons hidden, so they cannot
            ' reach the address list.
            pnlGlobalAdressList.Visible = False
            pnlUser.Visible = True           ' User label sollen nicht geändert werden können
            bnViewAdmin.Visible = False
            bnViewUser.Visible = False
        End If

    End Sub

#End Region


    ''' <summary>
    ''' Fills gvForwardUser from mySelected_user.delegateBL, or from Exchange through ReadDelegates
    ''' when that list is empty, and finally sets lblInfo from whether delegateBL has entries.
    ''' </summary>
    Private Sub DisplayGrid()
        If Not gSettings.mySelected_user.delegateBL Is Nothing Then

            Dim oTmpTable As DataTable = New DataTable
            oTmpTable.Columns.AddRange(New DataColumn() {New DataColumn("Name"), New DataColumn("email_Adress")})

            ' An empty list hands off to ReadDelegates and returns at once, so the lblInfo update
            ' at the end is skipped on that path.
            Dim count As Integer = gSettings.mySelected_user.delegateBL.Count
            If count = 0 Then

                ReadDelegates(gSettings.mySelected_user.Mail)
                Exit Sub

            Else

                ' The logged figure is the last index, one less than the entry count.
                Log.Debug("DelegateBL Count: " & CStr(gSettings.mySelected_user.delegateBL.Count - 1))
                For i As Integer = 0 To gSettings.mySelected_user.delegateBL.Count - 1

                    Try
                        ' Rows are only added when ADConnected is false; with it true the loop
                        ' adds nothing and the grid keeps whatever it last had bound.
                        If Not ADConnected Then

                            Dim _dispname As String = String.Empty
                            Dim _mail As String = String.Empty
                            Try
                                ' Entries are expected as a display name followed by a bracketed
                                ' mail address at the very end.
                                Dim tmp As String = gSettings.mySelected_user.delegateBL(i)

                                '"^"               # 1. Position - Zeilenanfang
                                '"(.*)"           # 2. Find first char(s)
                                '"\["             # 3. Find one char "["
                                '"(.*@.*\..*)"    # 4. Find email adress
                                '"\]$"            # 5. Find char "]" at the end position Zeilen Ende
                                Dim myRegEx As New System.Text.RegularExpressions.Regex("^(.*)\[(.*@.*\..*)\]$")

                                If myRegEx.IsMatch(tmp) Then
                                    Dim _result As System.Text.RegularExpressions.MatchCollection = myRegEx.Matches(tmp)
                                    _dispname = _result.Item(0).Groups(1).Value
                                    _mail = _result.Item(0).Groups(2).Value
                                Else
                                    _mail = String.Empty
                                End If

                                If Not String.IsNullOrEmpty(_mail) Then
                                    tmp = _mail
                                End If

                            Catch ex As Exception
                                Log.Error("DisplayGrid 0: " & ex.Message)
                            End Try

                            'check if user really exist!
                            Try
                                ' Each parsed address is checked against the contact service;
                                ' entries with no contact, rejected by CheckForAddUser, or whose
                                ' lookup throws are skipped.
                                Dim tmpUser As OofUser = gSettings.cWS.Service_Contact_Read(_mail)
                                If tmpUser Is Nothing Then
                                    Continue For
                                End If
                                'works also here for ldap exchange users

                                If Not CheckForAddUser(tmpUser) Then
                                    Continue For
                                End If

                            Catch ex As Exception
                                Log.Error("DisplayGrid 1: " & ex.Message)
                                Continue For
                            End Try

                            ' Display name and address come from the delegateBL text, not from the
                            ' looked-up contact.
                            oTmpTable.Rows.Add(_dispname, _mail)

                            If oTmpTable.Rows.Count > 0 Then
                                ' The grid is rebound after each accepted entry, so it always
                                ' shows the rows gathered so far.
                                gvForwardUser.DataSource = oTmpTable
                                gvForwardUser.DataBind()
                            Else
                                oTmpTable.Rows.Add(oTmpTable.NewRow())
                                gvForwardUser.DataSource = oTmpTable
                                gvForwardUser.DataBind()
                                Dim columnscount As Integer = gvForwardUser.Items(0).Cells.Count

                                gvForwardUser.Items(0).Cells.Clear()
                                gvForwardUser.Items(0).Cells.Add(New TableCell())
                                gvForwardUser.Items(0).Cells(0).ColumnSpan = columnscount

                                gvForwardUser.Items(0).Cells(0).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgNoDataFound)
                            End If

                        End If

                    Catch ex As Exception
                        ' A failure on one entry is logged at debug level and the loop moves to
                        ' the next one.
                        Log.Debug(gSettings.mySelected_user.delegateBL(i) & " Ex: " & ex.Message)
                    End Try
                Next

            End If

        Else
            Log.Debug("DelegateBL xL is nothing!")
        End If

        ' The label depends only on delegateBL having entries, not on how many rows survived the
        ' checks; a null list shows the empty placeholder grid.
        If gSettings.mySelected_user.delegateBL IsNot Nothing AndAlso gSettings.mySelected_user.delegateBL.Count > 0 Then
            lblInfo.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblmsgOtherMailBox)
        Else
            DisplayEmptyGrid()
            lblInfo.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblmsgNoOtherMailBox)
        End If

    End Sub

    ''' <summary>
    ''' Reads the delegates of the given mailbox through the Exchange web service and binds name and
    ''' primary SMTP address into gvForwardUser, or a disabled one-row message grid when none are
    ''' found.
    ''' </summary>
    Private Sub ReadDelegates(sMailbox As Object)
        Try
            Log.Debug("ReadDelegates")
            Dim oTmpTable As DataTable = New DataTable
            oTmpTable.Columns.AddRange(New DataColumn() {New DataColumn("Name"), New DataColumn("email_Adress")})

            Log.Debug("ReadDelegates")

            Try

                Log.Debug("Getdelegate:" & gSettings.mySelected_user.Mail)
                Dim Mailbox As New Mailbox

                ' The Object parameter is cast to String, so callers must pass the mailbox address
                ' as text.
                Mailbox.EmailAddress = CType(sMailbox, String)

                ' The Exchange session is opened lazily for this mailbox; btnAccept1 clears
                ' ewsService after a switch so the next call opens a session for the new user.
                If gSettings.cWS.ewsService Is Nothing Then
                    Try
                        gSettings.cWS.InitSession2010(Mailbox.EmailAddress)
                    Catch ex As Exception
                        Log.Error("ReadDelegates:" & ex.Message)
                        ShowWarning(ex.Message)
                        ' A failed session start shows the error and returns before any binding,
                        ' leaving the grid as it was.
                        Exit Sub
                    End Try
                End If

                Dim responce As DelegateResponse = gSettings.cWS.ewsService.GetDelegate(Mailbox, True)

                'Process the results
                Log.Debug("ReadDelegates")
                If Not responce Is Nothing Then
                    Log.Debug("ReadDelegates")
                    Dim delegateUserResponce As System.Collections.Generic.IList(Of DelegateUserResponse) = responce.DelegateUserResponses
                    Log.Debug("ReadDelegates")

                    If Not delegateUserResponce Is Nothing Then
                        Log.Debug("delegateUserResponce Count: " & CStr(delegateUserResponce.Count - 1))
                        ' Each delegate response with a non-null DelegateUser adds one row;
                        ' responses without a user are skipped silently.
                        For count As Integer = 0 To delegateUserResponce.Count - 1
                            Dim _DUser As DelegateUser = delegateUserResponce.Item(count).DelegateUser

                            If Not _DUser Is Nothing Then
                                Log.Debug("User = " & _DUser.UserId.DisplayName & " [" & _DUser.UserId.PrimarySmtpAddress & "]")

                                oTmpTable.Rows.Add(_DUser.UserId.DisplayName, _DUser.UserId.PrimarySmtpAddress)

                                If Not _DUser Is Nothing Then
                                    Log.Debug("Try to get user (" & count.ToString & "): " & _DUser.UserId.PrimarySmtpAddress)

                                    Log.Debug("User = " & _DUser.UserId.DisplayName)
                                Else
                                    Log.Debug("_DUser = NOTHING")
                                End If
                            End If
                        Next
                    Else
                        Log.Debug("delegateUserResponce is nothing")
                    End If
                Else
                    Log.Debug("responce is nothing")
                End If

            Catch ex As Independentsoft.Exchange.ServiceRequestException
                ' Service request failures are only logged; execution continues below and binds
                ' whatever rows were read before the failure.
                Log.Error("SRE: " & ex.Message)
            End Try

            If oTmpTable.Rows.Count > 0 Then
                gvForwardUser.DataSource = oTmpTable
                gvForwardUser.DataBind()
            Else
                ' The no-data message goes into the Name column of a single row and the grid is
                ' disabled, so the message row cannot be selected.
                Dim mymessage As String = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgNoDataFound)
                oTmpTable.Rows.Add(mymessage)
                gvForwardUser.DataSource = oTmpTable
                gvForwardUser.DataBind()
                gvForwardUser.Enabled = False
            End If

        Catch ex As Exception
            ShowWarning(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Shows a grid-wide "no data" message in gvForwardUser and disables its Apply button.
    ''' </summary>
    Private Sub DisplayEmptyGrid()

        Dim oTmpTable As DataTable = New DataTable
        oTmpTable.Columns.AddRange(New DataColumn() {New DataColumn("Name"), New DataColumn("email_Adress")})

        ' The table was just created empty, so the else branch is the one that runs.
        If oTmpTable.Rows.Count > 0 Then
            gvForwardUser.DataSource = oTmpTable
            gvForwardUser.DataBind()
        Else
            ' One blank row is bound so that Items(0) exists; its cells are then replaced by a
            ' single cell spanning every column.
            oTmpTable.Rows.Add(oTmpTable.NewRow())
            gvForwardUser.DataSource = oTmpTable
            gvForwardUser.DataBind()
            Dim columnscount As Integer = gvForwardUser.Items(0).Cells.Count

            gvForwardUser.Items(0).Cells.Clear()
            gvForwardUser.Items(0).Cells.Add(New TableCell())
            gvForwardUser.Items(0).Cells(0).ColumnSpan = columnscount

            gvForwardUser.Items(0).Cells(0).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgNoDataFound)
        End If

        ' No row can be chosen here, so Apply is turned off.
        btnAccept.Enabled = False

    End Sub

    Protected Sub gvForwardUser_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gvForwardUser.SelectedIndexChanged
        ' NoInit is set as a string flag in session; it is not read by this page.
        Session("NoInit") = "True"
        ' The selected key is stored in gSettings, which the address-list grid also writes, so the
        ' last selection in either grid wins.
        gSettings.SelectedEMailin_OM = CStr(gvForwardUser.SelectedValue)
    End Sub

    ''' <summary>
    ''' Runs just before rendering, after any click handler of the same request, and rebuilds the
    ''' delegate grid from scratch each time.
    ''' </summary>
    Protected Sub gvForwardUser_PreRender(sender As Object, e As EventArgs) Handles gvForwardUser.PreRender

        ' Apply starts disabled and is enabled only if a bound row matches the stored selection.
        btnAccept.Enabled = False
        'Update the data source with new changes
        DisplayGrid()
        ' This second bind makes DataItem available on the items in this request; without it the
        ' loop below has no data to compare.
        gvForwardUser.DataBind()

        'Mark as selected
        For Each item As GridDataItem In gvForwardUser.Items
            ' Null and DBNull addresses, such as the blank placeholder row, are skipped before
            ' comparing.
            If item.DataItem IsNot Nothing Then
                If item.DataItem("email_Adress") IsNot Nothing Then
                    If Not IsDBNull(item.DataItem("email_Adress")) Then
                        If item.DataItem("email_Adress") = gSettings.SelectedEMailin_OM Then
                            item.Selected = True
                            btnAccept.Enabled = True
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Switches to the delegate chosen in gvForwardUser; with no stored selection the click does
    ''' nothing.
    ''' </summary>
    Private Sub btnAccept_ServerClick(sender As Object, e As EventArgs) Handles btnAccept.Click
        Dim xUser As OofUser = Nothing

        If Not String.IsNullOrEmpty(gSettings.SelectedEMailin_OM) Then
            ' The stored selection value is passed to GetUserBysAmAccountName as the account key.
            xUser = UserFromAnyWhere.Instance.GetUserBysAmAccountName(gSettings.SelectedEMailin_OM)
            If xUser Is Nothing Then

                ShowWarning(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblmsgUserIsNothing))

                Exit Sub
            Else
                ' Only the first replaced user is kept, so after several switches Cancel still
                ' returns to the original user.
                If gSettings.Save_mySelectedUser Is Nothing Then
                    gSettings.Save_mySelectedUser = gSettings.mySelected_user
                End If
                gSettings.mySelected_user = xUser
                ' Redirect ends the request, so nothing after this line runs.
                Response.Redirect("Default.aspx", True)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows a message in the warning panel until the next request hides it in Page_Load.
    ''' </summary>
    Private Sub ShowWarning(sText As String)
        Try
            pnlWarning.Visible = True
            lblWarning.Text = sText
        Catch ex As Exception
            Log.Error("ShowWarning: " & ex.Message)
        End Try
    End Sub

    Private Sub Page_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit
    End Sub

#Region "Search Menbers"

    ''' <summary>
    ''' Keeps the last search table in session so gvGalUser can be rebound on later postbacks;
    ''' DisplayGALUSers clears it first and sets it only when rows were found.
    ''' </summary>
    Public Property SearchResult As Object

        Get
            Return Session("SearchResult")
        End Get
        Set(value As Object)
            Session("SearchResult") = value
        End Set
    End Property

    ''' <summary>
    ''' Switches to the user chosen in the address-list grid after refusing the current user and
    ''' checking group membership.
    ''' </summary>
    Private Sub btnAccept1_ServerClick(sender As Object, e As EventArgs) Handles btnAccept1.Click
        'set selected user

        Dim xUser As OofUser = Nothing

        If Not String.IsNullOrEmpty(gSettings.SelectedEMailin_OM) Then
            xUser = UserFromAnyWhere.Instance.GetUserBysAmAccountName(gSettings.SelectedEMailin_OM)
            If xUser Is Nothing Then

                ' When no user is found, the selection is copied into the search box and the panel
                ' is hidden instead of switching.
                tbSearchFor.Text = gSettings.SelectedEMailin_OM

            Else

                Try
                    ' Self-selection is detected by comparing display names with the current user;
                    ' if the comparison throws, a warning is shown but the checks below still run.
                    Dim _Dummy As String = xUser.OurDisplayName
                    If gSettings.mySelected_user.OurDisplayName = _Dummy Then
                        tbSearchFor.Text = String.Empty
                        ShowWarning(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.CantSelectYourself))
                        Exit Sub
                    End If
                Catch ex As Exception
                    ShowWarning(ex.Message)
                End Try

                Dim bIsMemberOfUserGroup As Boolean = False


                ' UserShowOnlyThisGrp is a semicolon-separated list of group names; a missing or
                ' empty value lets every user through.
                If Not Session("UserShowOnlyThisGrp") Is Nothing Then
                    If Not String.IsNullOrEmpty(CStr(Session("UserShowOnlyThisGrp"))) Then
                        Dim myArr() As String = Session("UserShowOnlyThisGrp").ToString.Split(";"c)
                        For Each filter As String In myArr
                            'check user is member of
                            If filter = mySettingsOof.INI_AllUsersGroup Then
                                Log.Debug(String.Format("GAL-OpenUser - User {0} found as ALL USER GROUP Member of {1}.", xUser.Login, filter))
                                bIsMemberOfUserGroup = True
                                Exit For
                            End If

                            For i As Integer = 0 To xUser.MemberOf.Count - 1
                                Dim _CN_Dummy As String = String.Empty

                                ' Membership entries in distinguished-name form are matched with a
                                ' "cn=" prefix; other entries are compared as bare names.
                                If xUser.MemberOf(i).ToLower.StartsWith("cn=") Then
                                    _CN_Dummy = "cn="
                                End If

                                ' The match is case-insensitive and must cover the whole first
                                ' name component: filter "Sales" matches "CN=Sales,OU=Groups" via
                                ' "cn=sales," but not "CN=SalesTeam,OU=Groups".
                                If xUser.MemberOf(i).ToLower = _CN_Dummy & filter.ToLower OrElse xUser.MemberOf(i).ToLower.StartsWith(_CN_Dummy & filter.ToLower & ",") Then
                                    Log.Debug(String.Format("GAL-OpenUser - User {0} found as Member of {1}.", xUser.Login, filter))
                                    bIsMemberOfUserGroup = True
                                    ' This leaves only the membership loop; the outer loop keeps
                                    ' going over the remaining filters, but the flag stays True.
                                    Exit For
                                End If
                            Next
                        Next

                    Else
                        bIsMemberOfUserGroup = True
                    End If
                Else
                    bIsMemberOfUserGroup = True
                End If

                If Not bIsMemberOfUserGroup Then
                    ShowWarning("Access Denied / Zugriff verweigert")
                    Exit Sub
                End If

                tbSearchFor.Text = xUser.OurDisplayName
                If gSettings.Save_mySelectedUser Is Nothing Then
                    gSettings.Save_mySelectedUser = gSettings.mySelected_user
                End If

                gSettings.mySelected_user = xUser
                ' Clearing the Exchange session makes ReadDelegates open a new one for the newly
                ' selected user.
                gSettings.cWS.ewsService = Nothing
                Response.Redirect("Default.aspx", True)
            End If

            ' Reached only when the lookup returned no user, because the other branch redirects.
            pnlGlobalAdressList.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Restores the user that was active before the first switch and clears the kept copy so a
    ''' later switch records a new original.
    ''' </summary>
    Private Sub btnCancelSelection_ServerClick(sender As Object, e As EventArgs) Handles btnCancelSelection.Click
        'Save_mySelectedUser

        If Not gSettings.Save_mySelectedUser Is Nothing Then
            gSettings.mySelected_user = gSettings.Save_mySelectedUser
        End If
        gSettings.Save_mySelectedUser = Nothing

        pnlGlobalAdressList.Visible = False
        Response.Redirect("Default.aspx", True)
    End Sub

    ''' <summary>
    ''' Runs the address-list search; fewer than two characters shows the panel and repeats the hint
    ''' label as a warning.
    ''' </summary>
    Protected Sub SelectUser(sender As Object, e As EventArgs) Handles btnSearch.Click
        Try
            If tbSearchFor.Text.Length < 2 Then
                pnlGlobalAdressList.Visible = True
                ShowWarning(lblInfo.Text)
                Exit Sub
            End If

            'Call Search for user
            DisplayGALUSers(CInt(numMaxResults.Text), tbSearchFor.Text)

        Catch ex As Exception
            ShowWarning(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Searches the address list and binds an eight-column table whose first two columns hold name
    ''' and address; the other six stay empty for every row.
    ''' </summary>
    Private Sub DisplayGALUSers(maxValues As Integer, Searchfor As String)

        SearchResult = Nothing

        Try
            gvGalUser.Enabled = True

            Dim _result As List(Of String()) = Nothing

            Dim TableGUser As DataTable

            If Not String.IsNullOrEmpty(Searchfor) Then
                ' This text and the disabled button are replaced later in the same request, so the
                ' browser only ever sees the final state.
                lblSearchInfo.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearchRunning)
                btnSearch.Enabled = False
                startTime = DateTime.Now

                ' The web service client is created on demand when the session has none yet.
                If gSettings.cWS Is Nothing Then
                    gSettings.cWS = New clsWebService(gSettings.GlobalSettings, False)
                End If

                Try
                    _result = gSettings.cWS.GetGALUsers(maxValues, Searchfor)
                Catch ex As Exception
                    Log.Error("DisplayGALUSers: " & ex.Message)

                End Try
            End If

            TableGUser = New DataTable
            TableGUser.Columns.AddRange(New DataColumn() {
                                        New DataColumn("Name"),
                                        New DataColumn("email_Adress"),
                                        New DataColumn("Position"),
                                        New DataColumn("Business_telephone"),
                                        New DataColumn("Office"),
                                        New DataColumn("Department"),
                                        New DataColumn("Company"),
                                        New DataColumn("Alias")
                                        })
            If Not _result Is Nothing Then
                For i As Integer = 0 To _result.Count - 1
                    ' Each result array must have at least two entries: index 0 is the name, index
                    ' 1 the address used as the selection key.
                    TableGUser.Rows.Add(_result(i)(0), _result(i)(1))
                Next
            End If

            EndTime = DateTime.Now
            ' The elapsed time is formatted below with "{0:F}", so 1.2345 seconds is shown as
            ' "1.23".
            elapsedTicks = EndTime.Ticks - startTime.Ticks
            elapsedSpan = New TimeSpan(elapsedTicks)

            If TableGUser.Rows.Count > 0 Then
                ' Only a non-empty result is kept in session; an empty one leaves SearchResult
                ' Nothing, which gvGalUser_PreRender treats as nothing to rebind.
                SearchResult = TableGUser
                gvGalUser.DataSource = TableGUser
                gvGalUser.DataBind()

                lblSearchInfo.Text = TableGUser.Rows.Count & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sResult) & " (" & String.Format("{0:F}", elapsedSpan.TotalSeconds) & " " & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSeconds) & ")"

            Else

                Dim myMessage As String = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgNoDataFound)
                Dim aString As String = String.Empty

                ' The message row fills the Name column and all seven other columns with empty
                ' strings, and the grid is disabled so it cannot be selected.
                TableGUser.Rows.Add(myMessage, aString, aString, aString, aString, aString, aString, aString)
                gvGalUser.DataSource = TableGUser
                gvGalUser.DataBind()
                gvGalUser.Enabled = False
                ' The count subtracts the message row, so an empty search reports 0 results.
                lblSearchInfo.Text = (TableGUser.Rows.Count - 1) & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sResult) & " (" & String.Format("{0:F}", elapsedSpan.TotalSeconds) & " " & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSeconds) & ")"

                btnAccept.Enabled = False
            End If

            btnSearch.Enabled = True
        Catch ex As Exception
            ' Failures outside the search call show a generic two-line warning and re-enable the
            ' grid and search button.
            ShowWarning(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearchDeputyNotPossible) & Environment.NewLine & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sContactServiceDesk))
            gvGalUser.Enabled = True
            btnSearch.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Hides the warning panel on request; Page_Load would hide it on the next request anyway.
    ''' </summary>
    Sub btnWarningClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        pnlWarning.Visible = False
    End Sub

    Protected Sub gvGalUser_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gvGalUser.SelectedIndexChanged
        ' Stores the chosen row's key in the same field gvForwardUser uses.
        gSettings.SelectedEMailin_OM = CStr(gvGalUser.SelectedValue)
    End Sub

    ''' <summary>
    ''' Rebinds the address-list grid from the session table on each render and reselects the row
    ''' whose address matches the stored selection.
    ''' </summary>
    Protected Sub gvGalUser_PreRender(sender As Object, e As EventArgs) Handles gvGalUser.PreRender

        btnAccept1.Enabled = False
        ' Binding is skipped only when there is no stored result and the grid is disabled, which
        ' keeps the no-data message row bound by DisplayGALUSers.
        If SearchResult Is Nothing AndAlso Not gvGalUser.Enabled Then Exit Sub
        'Update the data source with new changes
        gvGalUser.DataSource = SearchResult
        gvGalUser.DataBind()

        'Mark selected
        For Each item As GridDataItem In gvGalUser.Items
            ' A matching row is selected and Apply enabled; with no match Apply stays disabled
            ' from the line above.
            If item.DataItem("email_Adress") = gSettings.SelectedEMailin_OM Then
                item.Selected = True
                btnAccept1.Enabled = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same restore-and-redirect as btnCancelSelection, for the address-list panel.
    ''' </summary>
    Private Sub btnCancelSelection1_ServerClick(sender As Object, e As EventArgs) Handles btnCancelSelection1.Click
        'Save_mySelectedUser

        If Not gSettings.Save_mySelectedUser Is Nothing Then
            gSettings.mySelected_user = gSettings.Save_mySelectedUser
        End If
        gSettings.Save_mySelectedUser = Nothing

        pnlGlobalAdressList.Visible = False
        Response.Redirect("Default.aspx", True)
    End Sub

#End Region

    ''' <summary>
    ''' Switches a master to the delegate view; CheckView is called directly because Page_Load only
    ''' calls it on the first load.
    ''' </summary>
    Private Sub bnViewUser_Click(sender As Object, e As EventArgs) Handles bnViewUser.Click
        If Session("ViewOMMaster") Is Nothing Then
            Session("ViewOMMaster") = False
        End If
        Session("ViewOMMaster") = False
        CheckView()
    End Sub

    ''' <summary>
    ''' Switches a master back to the address-list view and redraws the panels at once.
    ''' </summary>
    Private Sub bnViewAdmin_Click(sender As Object, e As EventArgs) Handles bnViewAdmin.Click
        If Session("ViewOMMaster") Is Nothing Then
            Session("ViewOMMaster") = True
        End If
        Session("ViewOMMaster") = True
        CheckView()
    End Sub

    ''' <summary>
    ''' Sets every caption from the language table for gSettings.UserLanguage, plus a few fixed
    ''' texts that exist only in English and German.
    ''' </summary>
    Protected Sub setLanguage()

        CType(btnClose.FindControl("lblClose"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sClose)

        CType(btnCancelSelection.FindControl("lblCancelSelection"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCancel)

        CType(btnAccept.FindControl("lblAccept"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sApply)
        CType(btnCancelSelection1.FindControl("lblCancelSelection1"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCancel)

        CType(btnAccept1.FindControl("lblAccept1"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sApply)

        bnViewAdmin.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sGALAdmin)
        bnViewUser.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDelegatesUser)

        ' Column indices must follow the DataTable column order built in DisplayGrid and
        ' DisplayGALUSers: two columns here, eight for gvGalUser.
        gvForwardUser.Columns.Item(0).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sName)
        gvForwardUser.Columns.Item(1).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sEMail)

        gvGalUser.Columns.Item(0).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sName)
        gvGalUser.Columns.Item(1).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sEMail)

        gvGalUser.Columns.Item(2).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sPosition)
        gvGalUser.Columns.Item(3).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sTelephone)
        gvGalUser.Columns.Item(4).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sOffice)
        gvGalUser.Columns.Item(5).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDepartment)
        gvGalUser.Columns.Item(6).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCompany)
        gvGalUser.Columns.Item(7).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAlias)

        lblSelectBeforeApply.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblMsgSelectBeforeApply)

        'labels
        lblMe.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSelectFromGlobalAdressList)

        lblInfo.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearchMin2Chars)
        tbSearchFor.Label = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearchlbl)
        numMaxResults.Label = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sMaxresults)
        CType(btnSearch.FindControl("lblSearch"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sStartSearch)

        ltActionHeader.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblmsgActionHeaderOM)

        ' These fixed texts are English by default; any language code starting with "de" gets
        ' German, and every other language keeps English.
        RadLabel1.Text = "For a search, enter at least 2 characters and click Start search"

        tbSearchFor.Attributes.Add("PlaceHolder", "Enter search value")

        RadLabel2.Text = "Select first, before click Apply"

        If Not gSettings.UserLanguage.ToLower.StartsWith("en") Then
            If gSettings.UserLanguage.ToLower.StartsWith("de") Then
                RadLabel1.Text = "Für eine Suche geben Sie mindestens 2 Zeichen ein und klicken Sie auf Suche starten"
                tbSearchFor.Attributes.Add("PlaceHolder", "Suche nach, hier eingeben")
                RadLabel2.Text = "Wählen Sie zunächst, dann klicken Sie auf Übernehmen"
            End If
        End If
    End Sub

End Class
