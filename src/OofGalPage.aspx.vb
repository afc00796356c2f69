' Lets a signed-in user search the global address list and pick one entry, either to act as that
' user or to return the address to a calling page. A search fills a DataTable that is kept in
' session, so every later request can rebind the grid from it. Picking a row stores its address in
' gSettings.SelectedEMailin_OofGalForm, PreRender marks the matching row and enables Accept, and
' Accept or Cancel then finishes the flow by redirecting. The original user is saved once so that
' Cancel can restore it.
Option Strict Off
Option Explicit On

Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports System.Data
Imports System.Collections.Generic
Imports System.Web.UI
Public Class OofGalPage
  Inherits BasePage

  ' *************************
  ' * Auswahl Oof-Empfänger *
  ' * aus der                *
  ' * GlobaleAdressliste     *
  ' *************************

  Dim startTime As DateTime = DateTime.Now
  Dim EndTime As DateTime = DateTime.Now
  Dim elapsedTicks As Long = 0
  Dim elapsedSpan As New TimeSpan

  Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    ' Without a selected user the page cannot work, and Redirect with True ends the request here,
    ' so nothing below runs.
    If modBase.gSettings.mySelected_user Is Nothing Then
      Response.Redirect("Default.aspx", True)
    End If

    ' The warning is hidden on every load, and event handlers, which run after Load, show it again
    ' when needed.
    pnlWarning.Visible = False
    ' Labels and grid headers are set on every request, postbacks included.
    setLanguage()
    If Not IsPostBack Then

    End If


  End Sub

  Private Sub ShowWarning(sText As String)
    pnlWarning.Visible = True
    lblWarning.Text = sText
  End Sub

  Private Sub Page_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit
  End Sub
  ''' <summary>
  ''' Backed by session state, so the search table survives postbacks and PreRender can rebind it.
  ''' </summary>
  Public Property SearchResult As Object
    Get
      Return Session("SearchResult")
    End Get
    Set(value As Object)
      Session("SearchResult") = value
    End Set
  End Property

  Private Sub btnAccept1_ServerClick(sender As Object, e As EventArgs) Handles btnAccept1.Click
    Dim user As OofUser = Nothing
    Dim umkopieren As String

    ' With Option Strict Off this is a late-bound comparison. When the flag is missing or not
    ' True, the else branch treats the page as a picker for another page.
    If Session("GALUserValidation") = True Then
      If Not String.IsNullOrEmpty(gSettings.SelectedEMailin_OofGalForm) Then

        ' The stored grid value is used as the account name for the lookup. If nothing is found,
        ' the value is put back into the search box and the user stays on the page.
        user = UserFromAnyWhere.Instance().GetUserBysAmAccountName(gSettings.SelectedEMailin_OofGalForm)
        If user Is Nothing Then
          tbSearchFor.Text = gSettings.SelectedEMailin_OofGalForm
          Exit Sub
        End If

        Try
          umkopieren = user.OurDisplayName

          ' Picking the current user is refused by comparing display names.
          If gSettings.mySelected_user.OurDisplayName = umkopieren Then
            tbSearchFor.Text = String.Empty
            ShowWarning(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.CantSelectYourself))
            Exit Sub
          End If

        Catch ex As Exception
          ShowWarning(ex.Message)
        End Try

        tbSearchFor.Text = user.OurDisplayName

        ' The original user is saved only the first time, so after several switches Cancel still
        ' restores the user the session started with.
        If gSettings.Save_mySelectedUser Is Nothing Then
          gSettings.Save_mySelectedUser = gSettings.mySelected_user
        End If

        gSettings.mySelected_user = user

        ' Clears the service object held for the previous user before the new user takes effect.
        gSettings.cWS.ewsService = Nothing

        Response.Redirect("Default.aspx", True)
      End If
    Else
      If Not Session("GALReturn") Is Nothing Then
        ' GALReturn is a return URL. It is cleared before redirecting so it is used only once, and
        ' the chosen address travels back in GALResponce.
        Dim b As String = CStr(Session("GALReturn"))

        Session("GALReturn") = Nothing
        Session("GALResponce") = gSettings.SelectedEMailin_OofGalForm
        Response.Redirect(b, True)
      End If

    End If

  End Sub

  Protected Sub SelectUser(sender As Object, e As EventArgs) Handles btnSearch.Click
    Try
      ' lblInfo holds the minimum-two-characters hint set in setLanguage, and it is reused here as
      ' the warning text. A non-numeric max-results value makes CInt throw, which the Catch below
      ' reports.
      If tbSearchFor.Text.Length < 2 Then
        ShowWarning(lblInfo.Text)
      Else
        DisplayGALUSers(CInt(numMaxResults.Text), tbSearchFor.Text)
      End If
    Catch ex As Exception
      ShowWarning(ex.Message)

    End Try
  End Sub

  Private Sub DisplayGALUSers(maxValues As Integer, Searchfor As String)

    ' The previous result is cleared first, so a failed search leaves no stale rows for PreRender
    ' to rebind.
    SearchResult = Nothing
    Try
      Me.gvGalUser.Enabled = True
      Dim oResult As List(Of String()) = Nothing

      If Not String.IsNullOrEmpty(Searchfor) Then
        lblSearchInfo.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearchRunning)
        btnSearch.Enabled = False
        startTime = DateTime.Now
        ' The web service is created lazily and then reused through gSettings.
        If (gSettings.cWS Is Nothing) Then gSettings.cWS = New clsWebService(gSettings.GlobalSettings, False)
        Try
          ' A failing service call is swallowed, leaves oResult as Nothing and ends in the no-data
          ' placeholder.
          oResult = gSettings.cWS.GetGALUsers(maxValues, Searchfor)
        Catch ex As Exception

        End Try


      End If

      Dim oDataTable As DataTable = New DataTable()

      oDataTable.Columns.AddRange(New DataColumn() {
                            New DataColumn("Name"),
                            New DataColumn("email_Adress"),
                            New DataColumn("Position"),
                            New DataColumn("Business_telephone"),
                            New DataColumn("Office"),
                            New DataColumn("Department"),
                            New DataColumn("Company"),
                            New DataColumn("Alias")
                       })


      If Not (oResult Is Nothing) Then
        For i As Integer = 0 To oResult.Count - 1
          ' Only the first two elements of each result array are used, as name and address, and
          ' every other column stays empty. Each array therefore needs at least two elements.
          oDataTable.Rows.Add(oResult(i)(0), oResult(i)(1))
        Next
      End If
      ' update Statusline
      EndTime = DateTime.Now
      ' Example: a difference of 15,000,000 ticks is 1.5 seconds, which "{0:F}" shows as "1.50".
      elapsedTicks = EndTime.Ticks - startTime.Ticks
      elapsedSpan = New TimeSpan(elapsedTicks)

      If oDataTable.Rows.Count > 0 Then
        ' Only real results are stored in session.
        SearchResult = oDataTable
        gvGalUser.DataSource = oDataTable
        gvGalUser.DataBind()
        lblSearchInfo.Text = oDataTable.Rows.Count & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sResult) &
         " (" & String.Format("{0:F}", elapsedSpan.TotalSeconds) & " " & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSeconds) & ")"

      Else

        Dim sNoData = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.msgNoDataFound)
        Dim sName = String.Empty
        Dim sEMail = String.Empty
        Dim sPosition = String.Empty
        Dim sTelephone = String.Empty
        Dim sOffice = String.Empty
        Dim sDepartment = String.Empty
        Dim sCompany = String.Empty

        ' A single placeholder row carries the no-data message, and the grid is disabled so it
        ' cannot be selected.
        oDataTable.Rows.Add(sNoData, sName, sEMail, sPosition, sTelephone, sOffice, sDepartment, sCompany)
        gvGalUser.DataSource = oDataTable
        gvGalUser.DataBind()
        gvGalUser.Enabled = False
        ' One is subtracted so the placeholder row is not counted, and the status line reads 0
        ' results.
        lblSearchInfo.Text = (oDataTable.Rows.Count - 1) & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sResult) &
                            " (" & String.Format("{0:F}", elapsedSpan.TotalSeconds) & " " & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSeconds) & ")"
      End If
      btnSearch.Enabled = True


    Catch ex As Exception
      ShowWarning(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearchDeputyNotPossible) &
             Environment.NewLine & clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sContactServiceDesk))
      Me.gvGalUser.Enabled = True
      btnSearch.Enabled = True
    End Try
  End Sub


  Sub btnWarningClick(sender As Object, e As EventArgs) Handles btnClose.Click
    pnlWarning.Visible = False
  End Sub

  Protected Sub gvGalUser_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gvGalUser.SelectedIndexChanged
    ' Only stores the selection. Accept is enabled later, in PreRender, once the value is found
    ' among the rows.
    gSettings.SelectedEMailin_OofGalForm = gvGalUser.SelectedValue
  End Sub

  ''' <summary>
  ''' The grid is rebound from the session on every request, except while the disabled no-data
  ''' placeholder is shown. Accept is enabled only when the stored
  ''' address is among the current rows.
  ''' </summary>
  Protected Sub gvGalUser_PreRender(sender As Object, e As EventArgs) Handles gvGalUser.PreRender
    btnAccept1.Enabled = False
    If SearchResult Is Nothing AndAlso Not gvGalUser.Enabled Then Exit Sub
    gvGalUser.DataSource = SearchResult
    gvGalUser.DataBind()

    ' DataItem can be read here because the grid was just bound in this same request.
    For Each oItem As GridDataItem In gvGalUser.Items
      If oItem.DataItem("email_Adress") = gSettings.SelectedEMailin_OofGalForm Then
        oItem.Selected = True
        btnAccept1.Enabled = True
      End If
    Next
  End Sub

  Private Sub btnCancelSelection1_ServerClick(sender As Object, e As EventArgs) Handles btnCancelSelection1.Click
    If gSettings.Save_mySelectedUser IsNot Nothing Then
      gSettings.mySelected_user = gSettings.Save_mySelectedUser
    End If
    gSettings.Save_mySelectedUser = Nothing
    ' Selection and response are cleared before returning, so the caller receives no address on
    ' cancel.
    If Not Session("GALReturn") Is Nothing Then
      Dim b As String = CStr(Session("GALReturn"))

      Session("GALReturn") = Nothing
      gSettings.SelectedEMailin_OofGalForm = Nothing
      Session("GALResponce") = Nothing
      Response.Redirect(b, True)
    End If

  End Sub


  Protected Sub setLanguage()

    ' Button captions are Literals nested inside the buttons and found by ID.
    CType(btnClose.FindControl("lblClose"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sClose)
    CType(btnCancelSelection1.FindControl("lblCancelSelection1"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCancel)
    CType(btnAccept1.FindControl("lblAccept1"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sApply)

    ' Headers are assigned by position, so these indexes must follow the grid's column order.
    gvGalUser.Columns(0).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sName)
    gvGalUser.Columns(1).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sEMail)
    gvGalUser.Columns(2).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sPosition)
    gvGalUser.Columns(3).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sTelephone)
    gvGalUser.Columns(4).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sOffice)
    gvGalUser.Columns(5).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sDepartment)
    gvGalUser.Columns(6).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCompany)
    gvGalUser.Columns(7).HeaderText = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sAlias)

    lblMe.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSelectFromGlobalAdressList)
    lblInfo.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearchMin2Chars)
    tbSearchFor.Label = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sSearchlbl)
    numMaxResults.Label = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sMaxresults)
    CType(btnSearch.FindControl("lblSearch"), Literal).Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sStartSearch)

    ltActionHeader.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.lblmsgActionHeaderOM)

    If gSettings.UserLanguage.ToLower.StartsWith("en") Then

    ElseIf gSettings.UserLanguage.ToLower.StartsWith("de") Then

    Else

    End If

  End Sub

End Class
