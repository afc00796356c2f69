' Code-behind for an ASP.NET page that shows and manages a mailbox's Work-Life-Balance rule and
' folder through the web service object held in gSettings. Page_Load hides the warning and sets
' the texts on every request. On the first load only, it fills the pickers from the selected item
' with InitMe, creates or reuses gSettings.cWS, opens a session for the selected user's mail, and
' calls GetWLBState if that succeeds. Each admin button calls one cWS method for that mail address
' and writes the result into lblWLBInfo. The two date handlers keep the end date on or after the
' start date.
Imports NLog
Imports Telerik.Web.UI

Public Class OofWLBPage
    Inherits BasePage

    ''' <summary>
    ''' The control fields are bound to the markup by ID, and WithEvents lets the Handles clauses
    ''' below attach to their events.
    ''' </summary>
    Protected WithEvents myPanel As Global.Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents lblTop As Global.Telerik.Web.UI.RadLabel
    Protected WithEvents hlBack As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents lblSD As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents bnWLBGetState As Global.Telerik.Web.UI.RadButton
    Protected WithEvents cbWLBRuleExist As Global.Telerik.Web.UI.RadCheckBox
    Protected WithEvents bnWLBMoveToInbox As Global.Telerik.Web.UI.RadButton
    Protected WithEvents lblItemsInFolder As Global.Telerik.Web.UI.RadLabel
    Protected WithEvents pnlDateTime As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents gbDefine As Global.Telerik.Web.UI.RadLabel
    Protected WithEvents lblFrom As Global.Telerik.Web.UI.RadLabel
    Protected WithEvents jsccWLBStartDate As Global.Telerik.Web.UI.RadDatePicker
    Protected WithEvents ltDatePickerStartDate As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents pnlStartTime As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents jsccWLBStartTime As Global.Telerik.Web.UI.RadComboBox
    Protected WithEvents lblTo As Global.Telerik.Web.UI.RadLabel
    Protected WithEvents jsccWLBEndDate As Global.Telerik.Web.UI.RadDatePicker
    Protected WithEvents ltDatePickerEndDate As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents pnlEndTime As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents jsccWLBEndTime As Global.Telerik.Web.UI.RadComboBox
    Protected WithEvents lblPriority As Global.Telerik.Web.UI.RadLabel
    Protected WithEvents cbJustWLB As Global.Telerik.Web.UI.RadCheckBox
    Protected WithEvents bnAdmin As Global.Telerik.Web.UI.RadButton
    Protected WithEvents gbWLB1Admin As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents gbWLBAdmin As Global.Telerik.Web.UI.RadLabel
    Protected WithEvents bnWLBCreateFolder As Global.Telerik.Web.UI.RadButton
    Protected WithEvents bnWLBShowFolder As Global.Telerik.Web.UI.RadButton
    Protected WithEvents bnWLBHideFolder As Global.Telerik.Web.UI.RadButton
    Protected WithEvents bnWLBDeleteFolder As Global.Telerik.Web.UI.RadButton
    Protected WithEvents bnWLBMoveToWLB As Global.Telerik.Web.UI.RadButton
    Protected WithEvents bnWLBCreateRule As Global.Telerik.Web.UI.RadButton
    Protected WithEvents bnWLBDeleteRule As Global.Telerik.Web.UI.RadButton
    Protected WithEvents bnWLBGetRule As Global.Telerik.Web.UI.RadButton
    Protected WithEvents lblWLBInfo As Global.Telerik.Web.UI.RadLabel
    Protected WithEvents btOK As Global.Telerik.Web.UI.RadButton
    Protected WithEvents btCancel As Global.Telerik.Web.UI.RadButton
    Protected WithEvents pnlWarning As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblWarning As Global.Telerik.Web.UI.RadLabel
    Protected WithEvents btnClose As Global.Telerik.Web.UI.RadButton
    Protected WithEvents RadAjaxLoadingPanel1 As Global.Telerik.Web.UI.RadAjaxLoadingPanel

    ''' <summary>
    ''' Within this page, only GetWLBState's catch block writes to this logger.
    ''' </summary>
    Private Log As Logger = LogManager.GetLogger("OofWLBPage")
    Private startTime As DateTime = DateTime.Now
    Private EndTime As DateTime = DateTime.Now
    Private elapsedTicks As Long = 0
    Private elapsedSpan As TimeSpan
    ''' <summary>
    ''' These hold the label prefixes. SetLanguage resets them on each request before GetWLBState
    ''' uses them, so the localized prefix is always in place.
    ''' </summary>
    Private msgPriority As String = "Priority"
    Private msgItems As String = "Items in Folder"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Redirect with True ends the request, so nothing below runs without an item; InitMe
        ' dereferences that item.
        If (gSettings.Item Is Nothing) Then Response.Redirect("Default.aspx", True)

        ' General warning message
        pnlWarning.Visible = False

        ' set language line
        SetLanguage()

        ' On postbacks the pickers keep the values posted back by the browser, and running InitMe
        ' again would overwrite the user's edits.
        If Not (IsPostBack) Then

            ' take over the selected user's data
            InitMe(gSettings.mySelected_user, gSettings.Item)

            ' init webservice connection
            If gSettings.cWS Is Nothing Then gSettings.cWS = New clsWebService(gSettings.GlobalSettings, False)

            ' init session
            Dim bState As Boolean = gSettings.cWS.InitSession2010(gSettings.mySelected_user.Mail)

            ' read WLB state from exchange
            If bState Then GetWLBState()
        End If

    End Sub

    ''' <summary>
    ''' Shows a message in the warning panel. Page_Load hides the panel again on the next request.
    ''' </summary>
    Private Sub ShowWarning(sText As String)

        pnlWarning.Visible = True
        lblWarning.Text = sText

    End Sub

    ''' <summary>
    ''' Set by InitMe; From, To, TFrom and TTo are read from it to fill the pickers.
    ''' </summary>
    Public Property Item As UserPropertiesInfo

    ''' <summary>
    ''' The pickers are first filled from the item's From and To values. If TFrom is present, each
    ''' time combo is then replaced by its picker's day combined with the parsed hours and minutes.
    ''' The empty catch stops at the first exception, such as a null item or malformed time text, so
    ''' controls set before that point keep their values.
    ''' </summary>
    Public Sub InitMe(user As OofUser, itemUPI As UserPropertiesInfo)

        Try
            Item = itemUPI

            jsccWLBEndTime.SelectedValue = DateTime.MaxValue
            jsccWLBStartTime.SelectedValue = DateTime.MinValue

            jsccWLBStartDate.SelectedDate = Item.From
            jsccWLBEndDate.SelectedDate = Item.To

            jsccWLBEndTime.SelectedValue = Item.To
            jsccWLBStartTime.SelectedValue = Item.From

            ' Only TFrom is tested, but TTo is parsed in the same block, so TTo is expected
            ' whenever TFrom is set.
            If Not String.IsNullOrEmpty(Item.TFrom) Then
                ' init start and end time
                Dim arrStart As String() = Split(Item.TFrom, ":")
                ' Text without a colon leaves arrStart(1) out of range; the outer catch absorbs
                ' that exception.
                Dim hh As Integer = CInt(arrStart(0))
                Dim mm As Integer = CInt(arrStart(1))
                ' The day and the time are joined as text and parsed back with CDate. For example,
                ' TFrom "08:30" gives hh 8 and mm 30, so the combo value becomes the start
                ' picker's day at 08:30.
                jsccWLBStartTime.SelectedValue = CDate(DateSerial(jsccWLBStartDate.SelectedDate.Value.Year, jsccWLBStartDate.SelectedDate.Value.Month, jsccWLBStartDate.SelectedDate.Value.Day) & " " & TimeSerial(hh, mm, 0))

                Dim arrEnd As String() = Split(Item.TTo, ":")
                hh = CInt(arrEnd(0))
                mm = CInt(arrEnd(1))
                jsccWLBEndTime.SelectedValue = CDate(DateSerial(jsccWLBEndDate.SelectedDate.Value.Year, jsccWLBEndDate.SelectedDate.Value.Month, jsccWLBEndDate.SelectedDate.Value.Day) & " " & TimeSerial(hh, mm, 0))
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' This and the following handlers pass the selected user's mail to one service call and show
    ''' the returned text. Where the call is wrapped in Try, an exception leaves lblWLBInfo
    ''' unchanged.
    ''' </summary>
    Private Sub bnWLBCreateFolder_Click(sender As Object, e As EventArgs) Handles bnWLBCreateFolder.Click

        Try
            lblWLBInfo.Text = gSettings.cWS.CreateWLBFolder(gSettings.mySelected_user.Mail)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub bnWLBDeleteFolder_Click(sender As Object, e As EventArgs) Handles bnWLBDeleteFolder.Click

        ' This call has no Try around it, so an exception from DeleteWLBFolder goes to the page's
        ' error handling.
        lblWLBInfo.Text = gSettings.cWS.DeleteWLBFolder(gSettings.mySelected_user.Mail)

    End Sub

    Private Sub bnWLBShowFolder_Click(sender As Object, e As EventArgs) Handles bnWLBShowFolder.Click

        Try
            lblWLBInfo.Text = gSettings.cWS.ShowWLBFolder(gSettings.mySelected_user.Mail)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub bnWLBHideFolder_Click(sender As Object, e As EventArgs) Handles bnWLBHideFolder.Click

        Try
            lblWLBInfo.Text = gSettings.cWS.HideWLBFolder(gSettings.mySelected_user.Mail)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub bnWLBMoveToWLB_Click(sender As Object, e As EventArgs) Handles bnWLBMoveToWLB.Click

        Try
            lblWLBInfo.Text = gSettings.cWS.WLBInboxMoveToWLB(gSettings.mySelected_user.Mail)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub bnWLBMoveToInbox_Click(sender As Object, e As EventArgs) Handles bnWLBMoveToInbox.Click

        Try
            ' GetWLBState makes the same call with True and uses the result as the folder's item
            ' count; here False is passed and the result is shown as text.
            lblWLBInfo.Text = gSettings.cWS.WLBMoveToInbox(gSettings.mySelected_user.Mail, False).ToString
        Catch ex As Exception
        End Try

    End Sub

    Private Sub bnWLBDeleteRule_Click(sender As Object, e As EventArgs) Handles bnWLBDeleteRule.Click

        Try
            lblWLBInfo.Text = gSettings.cWS.DeleteWLBRule(gSettings.mySelected_user.Mail).ToString
        Catch ex As Exception
        End Try

    End Sub

    Private Sub bnWLBCreateRule_Click(sender As Object, e As EventArgs) Handles bnWLBCreateRule.Click

        Try
            ' The rule window runs from now to 15 minutes later, for example 10:00 to 10:15, and
            ' does not use the date or time pickers.
            lblWLBInfo.Text = gSettings.cWS.CreateWLBRule(gSettings.mySelected_user.Mail, Now, Now.AddMinutes(15), False).ToString

        Catch ex As Exception
        End Try

    End Sub

    Private Sub bnWLBGetRule_Click(sender As Object, e As EventArgs) Handles bnWLBGetRule.Click

        Try
            ' Shows the ResponceValue of the rule query, the same value GetWLBState puts in this
            ' label when a rule exists.
            lblWLBInfo.Text = gSettings.cWS.GetWLBRule(gSettings.mySelected_user.Mail).ResponceValue
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Queries the rule and sets the form from it. When the query has no error and a rule exists,
    ''' the pickers are enabled and filled with the start and release dates, and the priority and
    ''' response are shown. Otherwise the pickers are disabled and the priority shows "-". The
    ''' checkbox is disabled in both branches, so it only displays the result. Any exception is
    ''' logged, and the controls stay as far as they were set.
    ''' </summary>
    Private Sub GetWLBState()

        Try

            ' Get Rule
            Dim interrogation As clsWorkLifeBalanceReturn = gSettings.cWS.GetWLBRule(gSettings.mySelected_user.Mail)

            ' Check Rule
            If Not interrogation.bError AndAlso interrogation.IsExist Then
                ' Rule Exist
                jsccWLBStartDate.Enabled = True
                jsccWLBStartTime.Enabled = True
                jsccWLBEndDate.Enabled = True
                jsccWLBEndTime.Enabled = True

                jsccWLBStartDate.SelectedDate = interrogation.WLBStartDate
                jsccWLBStartTime.SelectedValue = interrogation.WLBStartDate

                jsccWLBEndDate.SelectedDate = interrogation.WLBReleaseDate
                jsccWLBEndTime.SelectedValue = interrogation.WLBReleaseDate

                cbWLBRuleExist.Checked = interrogation.IsExist
                cbWLBRuleExist.Enabled = False
                ' For example, a priority of 3 shows as "Priority: 3" in English or "Priorität: 3"
                ' in German.
                lblPriority.Text = msgPriority & ": " & (interrogation.Priority)
                lblWLBInfo.Text = interrogation.ResponceValue
            Else
                ' Rule does NOT Exist
                jsccWLBStartDate.Enabled = False
                jsccWLBStartTime.Enabled = False
                jsccWLBEndDate.Enabled = False
                jsccWLBEndTime.Enabled = False

                cbWLBRuleExist.Enabled = False
                lblPriority.Text = msgPriority & ": -"
            End If

            ' Check Items in folder
            Dim cnt As Integer = gSettings.cWS.WLBMoveToInbox(gSettings.mySelected_user.Mail, True)
            interrogation.ItemsInFolder = cnt
            lblItemsInFolder.Text = msgItems & ": " & interrogation.ItemsInFolder
            bnWLBMoveToInbox.Enabled = (interrogation.ItemsInFolder > 0)

        Catch ex As Exception

            ' Only the exception message is logged, without the stack trace.
            Log.Error("ERROR bnWLBGetState: " & ex.Message)

        End Try

    End Sub

    Private Sub bnWLBGetState_Click(sender As System.Object, e As System.EventArgs) Handles bnWLBGetState.Click

        GetWLBState()

    End Sub

    Private Sub bnAdmin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bnAdmin.Click

        ' Each click flips the visibility of gbWLBAdmin, and the setting carries over to later
        ' postbacks.
        gbWLBAdmin.Visible = Not (gbWLBAdmin.Visible)

    End Sub

    ''' <summary>
    ''' Runs when the end date changes. If no start date is selected, .Value throws, so the start
    ''' becomes today. If the end date is before the start, or empty, it is set to the start date.
    ''' For example, with a start on the 10th and an end picked on the 8th, the end moves to the
    ''' 10th.
    ''' </summary>
    Private Sub jsccWLBEndDate_SelectedDateChanged(ByVal sender As System.Object, ByVal e As Telerik.Web.UI.Calendar.SelectedDateChangedEventArgs) Handles jsccWLBEndDate.SelectedDateChanged

        If sender.Equals(jsccWLBEndDate) Then
            Dim dDate As DateTime
            Try
                dDate = jsccWLBStartDate.SelectedDate.Value
            Catch ex As Exception
                dDate = Date.Today
                jsccWLBStartDate.SelectedDate = dDate
            End Try
            Try
                If jsccWLBEndDate.SelectedDate.Value < dDate Then
                    jsccWLBEndDate.SelectedDate = dDate
                End If
            Catch ex As Exception
                jsccWLBEndDate.SelectedDate = dDate
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Uses the same rule when the start changes. Moving the start past the current end pulls the
    ''' end forward to the new start, and clearing the start resets it to today.
    ''' </summary>
    Private Sub jsccWLBStartDate_SelectedDateChanged(ByVal sender As System.Object, ByVal e As Telerik.Web.UI.Calendar.SelectedDateChangedEventArgs) Handles jsccWLBStartDate.SelectedDateChanged

        If sender.Equals(jsccWLBStartDate) Then
            Dim dDate As DateTime
            Try
                dDate = jsccWLBStartDate.SelectedDate.Value
            Catch ex As Exception
                dDate = Date.Today
                jsccWLBStartDate.SelectedDate = dDate
            End Try
            Try
                If jsccWLBEndDate.SelectedDate.Value < dDate Then
                    jsccWLBEndDate.SelectedDate = dDate
                End If
            Catch ex As Exception
                jsccWLBEndDate.SelectedDate = dDate
            End Try
        End If

    End Sub


    ''' <summary>
    ''' English texts are set first, and German texts replace them only when the startup language
    ''' begins with "de"; any other language keeps English. OK and Cancel come from the lookup keyed
    ''' by gSettings.UserLanguage, while every other text depends on
    ''' mySettingsOof.INI_StartUpLanguage.
    ''' </summary>
    Private Sub SetLanguage()

        msgPriority = "Priority"
        msgItems = "Items in Folder"
        lblTop.Text = "Work-Life-Balance (WLB) settings"
        lblSD.Text = "Deliver eMail after return"
        btCancel.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sCancel)
        btOK.Text = clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.sOK)
        bnWLBGetState.Text = "Get state"
        cbWLBRuleExist.Text = "WLB-Rule exist"
        bnWLBMoveToInbox.Text = "Move eMails to Inbox"
        gbDefine.Text = "Define Date and Time range"
        lblFrom.Text = "Active from:"
        lblTo.Text = "Deliver from:"
        cbJustWLB.Text = "Just WLB-Entry - Do not send Automatic Reply"
        gbWLBAdmin.Text = "Work-Life-Balance (WLB)"
        bnWLBCreateFolder.Text = "Create Folder"
        bnWLBShowFolder.Text = "Show Folder"
        bnWLBHideFolder.Text = "Hide Folder"
        bnWLBDeleteFolder.Text = "Delete Folder"
        bnWLBMoveToWLB.Text = "Move eMails to WLB-Folder"
        bnAdmin.Text = "Options"
        bnWLBCreateRule.Text = "Create Rule"
        bnWLBDeleteRule.Text = "Delete Rule"
        bnWLBGetRule.Text = "Get Rule"

        ' The prefix test ignores case, so "en-US" keeps English, "DE-at" switches to German and
        ' "fr" stays English.
        If Not (mySettingsOof.INI_StartUpLanguage.ToLower.StartsWith("en")) Then
            If mySettingsOof.INI_StartUpLanguage.ToLower.StartsWith("de") Then

                msgPriority = "Priorität"
                msgItems = "Elemente im Ordner"
                lblTop.Text = "Einstellungen für Work-Life-Balance (WLB)"
                lblSD.Text = "E-Mails nach Rückkehr zustellen"
                bnWLBGetState.Text = "Status aktualisieren"
                cbWLBRuleExist.Text = "WLB-Regel existiert"
                bnWLBMoveToInbox.Text = "E-Mails in Posteingang verschieben"
                gbDefine.Text = "Datum und Zeit-Bereich festlegen"
                lblFrom.Text = "Aktiv ab:"
                lblTo.Text = "Zustellen ab:"
                cbJustWLB.Text = "Nur WLB-Eintrag - Keine automatischen Antworten senden"
                gbWLBAdmin.Text = "Work-Life-Balance (WLB)"
                bnWLBCreateFolder.Text = "Ordner erstellen"
                bnWLBShowFolder.Text = "Ordner sichtbar"
                bnWLBHideFolder.Text = "Ordner verstecken"
                bnWLBDeleteFolder.Text = "Ordner löschen"
                bnWLBMoveToWLB.Text = "E-Mails in den WLB-Ordner verschieben"
                bnAdmin.Text = "Optionen"
                bnWLBCreateRule.Text = "Regel erstellen"
                bnWLBDeleteRule.Text = "Regel löschen"
                bnWLBGetRule.Text = "Regel aktualisieren"

            End If
        End If

    End Sub


End Class
