Imports System.DirectoryServices.AccountManagement
Imports System.Net.Mail
Imports System.Windows.Forms
Imports galnetix.ConfigurationModel
Imports Independentsoft.Webdav.Exchange
Imports galnetix.AccountClasses
Imports NLog
Imports System.Web.Management
Imports Newtonsoft.Json

Partial Public Class OofConfigPage
    Inherits BasePage

    '''<summary>
    '''lblProxyUser control.
    '''</summary>
    Protected WithEvents lblProxyUser As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''tbProxyUser control.
    '''</summary>
    Protected WithEvents tbProxyUser As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblProxyPassword control.
    '''</summary>
    Protected WithEvents lblProxyPassword As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''tbProxyPassword control.
    '''</summary>
    Protected WithEvents tbProxyPassword As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''RadPageView8 control.
    '''</summary>
    Protected WithEvents RadPageView8 As Global.Telerik.Web.UI.RadPageView

    '''<summary>
    '''pnlReport control.
    '''</summary>
    Protected WithEvents pnlReport As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlHeaderReport control.
    '''</summary>
    Protected WithEvents pnlHeaderReport As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''chkSendLogsbyMail control.
    '''</summary>
    Protected WithEvents chkSendLogsbyMail As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''cbReportOnlyIfErrors control.
    '''</summary>
    Protected WithEvents cbReportOnlyIfErrors As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''cbAttachLogs control.
    '''</summary>
    Protected WithEvents cbAttachLogs As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''lblMailSrv control.
    '''</summary>
    Protected WithEvents lblMailSrv As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''tbMailSrv control.
    '''</summary>
    Protected WithEvents tbMailSrv As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblMailSrvPort control.
    '''</summary>
    Protected WithEvents lblMailSrvPort As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''tbMailSrvPort control.
    '''</summary>
    Protected WithEvents tbMailSrvPort As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''cbMailUseSSL control.
    '''</summary>
    Protected WithEvents cbMailUseSSL As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''lblMailUsr control.
    '''</summary>
    Protected WithEvents lblMailUsr As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''tbeMailUsr control.
    '''</summary>
    Protected WithEvents tbeMailUsr As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblMailPass control.
    '''</summary>
    Protected WithEvents lblMailPass As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''tbeMailPass control.
    '''</summary>
    Protected WithEvents tbeMailPass As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblMailFrom control.
    '''</summary>
    Protected WithEvents lblMailFrom As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''tbeMailFrom control.
    '''</summary>
    Protected WithEvents tbeMailFrom As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblhlpMailFrom control.
    '''</summary>
    Protected WithEvents lblhlpMailFrom As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblMailTo control.
    '''</summary>
    Protected WithEvents lblMailTo As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''tbeMailTO control.
    '''</summary>
    Protected WithEvents tbeMailTO As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblhlpMailTo control.
    '''</summary>
    Protected WithEvents lblhlpMailTo As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblMailSubject control.
    '''</summary>
    Protected WithEvents lblMailSubject As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''tbeMailSubject control.
    '''</summary>
    Protected WithEvents tbeMailSubject As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblhlpMailSubject control.
    '''</summary>
    Protected WithEvents lblhlpMailSubject As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''cbLogsJustOnError control.
    '''</summary>
    Protected WithEvents cbLogsJustOnError As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''RadPageView9 control.
    '''</summary>
    Protected WithEvents RadPageView9 As Global.Telerik.Web.UI.RadPageView

    '''<summary>
    '''pnlRegistration control.
    '''</summary>
    Protected WithEvents pnlRegistration As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlHeaderRegistration control.
    '''</summary>
    Protected WithEvents pnlHeaderRegistration As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblModeInfo control.
    '''</summary>
    Protected WithEvents lblModeInfo As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblTextBoxName control.
    '''</summary>
    Protected WithEvents lblTextBoxName As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''TextBoxName control.
    '''</summary>
    Protected WithEvents TextBoxName As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblTextBoxUsers control.
    '''</summary>
    Protected WithEvents lblTextBoxUsers As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''TextBoxUsers control.
    '''</summary>
    Protected WithEvents TextBoxUsers As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblDateTimePicker1 control.
    '''</summary>
    Protected WithEvents lblDateTimePicker1 As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''DateTimePicker1 control.
    '''</summary>
    Protected WithEvents DateTimePicker1 As Global.Telerik.Web.UI.RadDatePicker

    '''<summary>
    '''lblNumericUpDown1 control.
    '''</summary>
    Protected WithEvents lblNumericUpDown1 As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''NumericUpDown1 control.
    '''</summary>
    Protected WithEvents NumericUpDown1 As Global.Telerik.Web.UI.RadNumericTextBox

    '''<summary>
    '''lblTextBoxSerial control.
    '''</summary>
    Protected WithEvents lblTextBoxSerial As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''TextBoxSerial control.
    '''</summary>
    Protected WithEvents TextBoxSerial As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''cbIsProviderLicense control.
    '''</summary>
    Protected WithEvents cbIsProviderLicense As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''lblProviderLicense control.
    '''</summary>
    Protected WithEvents lblProviderLicense As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''bcCmdlet control.
    '''</summary>
    Protected WithEvents bcCmdlet As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''lblGobalInfo control.
    '''</summary>
    Protected WithEvents lblGobalInfo As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblFBA control.
    '''</summary>
    Protected WithEvents lblFBA As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblSSL control.
    '''</summary>
    Protected WithEvents lblSSL As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblRequiredInputColor control.
    '''</summary>
    Protected WithEvents lblRequiredInputColor As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''bnSave control.
    '''</summary>
    Protected WithEvents bnSave As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''pnlNoMaster control.
    '''</summary>
    Protected WithEvents pnlNoMaster As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblNoMasterUser control.
    '''</summary>
    Protected WithEvents lblNoMasterUser As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblNoMasterUserText1 control.
    '''</summary>
    Protected WithEvents lblNoMasterUserText1 As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblNoMasterUserText2 control.
    '''</summary>
    Protected WithEvents lblNoMasterUserText2 As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''RadWindowManager1 control.
    '''</summary>
    Protected WithEvents RadWindowManager1 As Global.Telerik.Web.UI.RadWindowManager

    ''' <summary>
    ''' Sends users who are not signed in to the logon page. On the first request it shows the
    ''' settings only to master administrators and prepares the fields. On every request it updates
    ''' the button state.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A user counts as signed in only when a selected user exists and that user has a mail
        ' address. A missing user and an empty address both lead to the logon page.
        If gSettings.mySelected_user Is Nothing OrElse String.IsNullOrEmpty(gSettings.mySelected_user.Mail) Then
            Try
                ' Passing True ends the response, so the rest of Page_Load does not run for a user
                ' who is not signed in. ASP.NET ends the request by raising ThreadAbortException,
                ' and the runtime raises it again at the end of the Catch block, so the empty
                ' handler does not let the page go on.
                Response.Redirect("logon.aspx", True)
            Catch ex As Exception
            End Try
        End If

        ' Language and field setup run only on the first request for the page, so a postback does
        ' not repeat them.
        If Not IsPostBack Then


            ' A session that never set the flag is stored as False. This gives the two Visible
            ' assignments below a Boolean to read. A missing entry and an explicit False both end
            ' up here, and True is left unchanged.
            If Session("isSuperMaster") Is Nothing Or Session("isSuperMaster") = False Then
                Session("isSuperMaster") = False
            End If

            ' The no-master notice and the master settings panel are always set to opposite
            ' visibility, so a user sees exactly one of them.
            pnlNoMaster.Visible = Not Session("isSuperMaster")
            pnlMaster.Visible = Session("isSuperMaster")

            SetLanguage()
            InitMe()
        End If

        ' This sits outside the IsPostBack block, so the button state is checked again on every
        ' request, including postbacks.
        CheckButtonState()
    End Sub

End Class
