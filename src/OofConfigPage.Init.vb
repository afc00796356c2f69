' Fills the out-of-office configuration page from stored settings. The fill first loads the global
' settings and asks the web service for the service state and licence counts, which can switch the
' page to a subscription mode with registration locked. It then copies values from the global
' settings and from mySettingsOof into the page controls and builds the fixed drop-down lists. The
' page's changed flag is reset last and the button state is re-evaluated.
Imports System.Security.Cryptography
Imports galnetix.clsLanguageStringContainer
Imports galnetix.RequestTypes
Imports NLog
Imports Telerik.Web.UI
Partial Class OofConfigPage
    Inherits BasePage
    ''' <summary>
    ''' Everything below reads gSettings, so ReadSettings must run before any other step; one
    ''' exception in the control fill stops the rest of the fill.
    ''' </summary>
    Public Sub InitMe()
        gSettings.ReadSettings(Context)
        ' The flag starts False, so the service check below always runs.
        Dim failed As Boolean = False
        If Not failed Then
            Log.Debug("Connect Done...")
            ' The request is keyed by the web code and customer ID just loaded into the global
            ' settings.
            Dim nw As New WebRequestPage(gSettings.GlobalSettings.WebCode, gSettings.GlobalSettings.CustomerID)
            Dim ret As returnString = nw.GetServiceStateAndLicences(ServiceStates.stOutOfOfficeServiceState)
            ' An error response is logged and sets the flag, but execution still goes on to parse
            ' the return value.
            If ret.responseState.ToLower = "error" Then
                Log.Error("CheckSerial ERROR in Responce: " & ret.responseValue)

                failed = True
            End If
            Try
                ' The return value is read as "count|quantity". For "3|25", the count 3 lies in 1
                ' to 8, so the flag becomes True and INI_Quantity becomes 25. For "0|25" the flag
                ' keeps its earlier value.
                Dim res() As String = ret.returnValue.Split("|"c)
                Dim quan As Integer = CInt(res(0))
                If quan >= 1 And quan <= 8 Then
                    failed = True
                    gSettings.GlobalSettings.INI_Quantity = CInt(res(1))
                End If
            Catch ex As Exception
                ' A missing field, a non-numeric part or a null return value lands here and resets
                ' the flag to False, which also clears an error flag set above.
                failed = False
            End Try
        End If
        ' A set flag fixes the licence user name, turns off demo mode and disables the
        ' registration panel. TextBoxName later shows this overwritten name.
        If failed Then
            gSettings.GlobalSettings.INI_Username = "CI-Cloud-Portal Abonnement"
            Demoversion = False
            pnlRegistration.Enabled = False
        End If
        ' Any exception in this block is only logged at the end. Controls after the failing line
        ' stay unfilled, and ReadUsers and CheckButtonState are skipped.
        Try
            With gSettings.GlobalSettings
                cbAllInsideCICloudPortal.Checked = mySettingsOof.INI_CloudAIC
                cbCloudMode.Checked = mySettingsOof.INI_CloudMode
                cbLicenceFromCICloudPortal.Checked = .LicenceFromCICloudPortal
                cbUseOauth.Checked = .UseOauth
                cbIsCIPVerified.Checked = .IsCIPVerified
                cbUseTLS12.Checked = mySettingsOof.INI_UseTLS12
                ' The all-inside option changes the stored settings as well as the page: cloud
                ' mode is forced on in mySettingsOof. Several boxes are checked and locked, and
                ' both portal buttons are hidden. Without the option, only the stored no-AD value
                ' is shown.
                If cbAllInsideCICloudPortal.Checked Then
                    mySettingsOof.INI_CloudMode = True
                    cbNoOwnAD.Checked = True
                    cbNoOwnAD.Enabled = False
                    cbIsCIPVerified.Checked = True
                    cbLicenceFromCICloudPortal.Checked = True
                    cbLicenceFromCICloudPortal.Enabled = False
                    btConnectPortal.Visible = False
                    btChangePortal.Visible = False
                Else
                    cbNoOwnAD.Checked = mySettingsOof.INI_NoActiveDirectory
                End If
                NoExchange = mySettingsOof.INI_NoExchange
                cbNoOwnExchange.Checked = NoExchange
                Dim crypt As New CryptEncrypt
                tbWebCode.Text = ""
                ' The web code goes through PassWord_EnCrypt twice and is shown only when the
                ' result is non-empty. The customer ID on the next line is shown without that
                ' check.
                If Not String.IsNullOrEmpty(crypt.PassWord_EnCrypt(mySettingsOof.INI_CloudWCC)) Then
                    tbWebCode.Text = crypt.PassWord_EnCrypt(mySettingsOof.INI_CloudWCC)
                End If
                tbCustomerID.Text = crypt.PassWord_EnCrypt(mySettingsOof.INI_CloudWCI)
                ' The verified box is display-only and always disabled, whatever its value.
                cbIsCIPVerified.Enabled = False
                cbUpdateCheckAuto.Checked = mySettingsOof.INI_UpdateCheckAuto
                tbCUser.Text = ""
                ' Cloud and proxy credentials go through PassWord_EnCrypt only when a value is
                ' stored; otherwise their boxes stay empty.
                If Not String.IsNullOrEmpty(mySettingsOof.INI_CloudServerUser) Then tbCUser.Text = crypt.PassWord_EnCrypt(mySettingsOof.INI_CloudServerUser)
                tbCPass.Text = ""
                If Not String.IsNullOrEmpty(mySettingsOof.INI_CloudServerPass) Then tbCPass.Text = crypt.PassWord_EnCrypt(mySettingsOof.INI_CloudServerPass)
                tbCDomain.Text = mySettingsOof.INI_CloudServerDomain
                tbCServer.Text = mySettingsOof.INI_CloudServerServer
                tbcGroup.Text = mySettingsOof.INI_CloudGroup
                tbProxyUser.Text = ""
                If Not String.IsNullOrEmpty(mySettingsOof.INI_ProxyServerUser) Then tbProxyUser.Text = crypt.PassWord_EnCrypt(mySettingsOof.INI_ProxyServerUser)
                tbProxyPassword.Text = ""
                If Not String.IsNullOrEmpty(mySettingsOof.INI_ProxyServerPass) Then tbProxyPassword.Text = crypt.PassWord_EnCrypt(mySettingsOof.INI_ProxyServerPass)
                ' DE and EN always take positions 0 and 1, and the defined languages follow in
                ' stored order. Index 0 is then selected, so DE shows first whatever is stored.
                cbLng.Items.Clear()
                cbLng.Items.Add("DE")
                cbLng.Items.Add("EN")
                For j As Integer = 0 To mySettingsOof.INI_DefineLanguage.Count - 1
                    cbLng.Items.Add(mySettingsOof.INI_DefineLanguage(j).Recognition)
                Next
                cbLng.SelectedIndex = 0
                ' Weekday names come from the user's language in order Monday to Sunday, so
                ' StartDayOfWeek 0 selects Monday and 6 selects Sunday.
                cboWeekstart.Items.Add(clr(gSettings.UserLanguage).ReturnLngString(LngString.Monday))
                cboWeekstart.Items.Add(clr(gSettings.UserLanguage).ReturnLngString(LngString.Thuesday))
                cboWeekstart.Items.Add(clr(gSettings.UserLanguage).ReturnLngString(LngString.Wednesday))
                cboWeekstart.Items.Add(clr(gSettings.UserLanguage).ReturnLngString(LngString.Thursday))
                cboWeekstart.Items.Add(clr(gSettings.UserLanguage).ReturnLngString(LngString.Friday))
                cboWeekstart.Items.Add(clr(gSettings.UserLanguage).ReturnLngString(LngString.Saturday))
                cboWeekstart.Items.Add(clr(gSettings.UserLanguage).ReturnLngString(LngString.Sunday))

                cboLoglevel.Items.Clear()
                ' Each item's value equals its position, so a stored log level of 0 to 4 selects
                ' Trace through Error.
                cboLoglevel.Items.Add(New DropDownListItem("Trace", 0))
                cboLoglevel.Items.Add(New DropDownListItem("Debug", 1))
                cboLoglevel.Items.Add(New DropDownListItem("Information", 2))
                cboLoglevel.Items.Add(New DropDownListItem("Warning", 3))
                cboLoglevel.Items.Add(New DropDownListItem("Error", 4))
                cboLoglevel.SelectedIndex = mySettingsOof.INI_Loglevel
                tbDomain.Text = .Domain
                tbUser.Text = .User
                tbPassword.Text = .Password
                tbExchangeServer.Text = .ExchangeServer
                tbEWSMail.Text = .EWSMail
                tbEWSServerUrl.Text = .EWSServerUrl
                ' Builds a ready-to-copy PowerShell command with the configured user inserted
                ' between double quotes. An empty user yields an empty quoted argument.
                tbCMDLET.Text = "New-ManagementRoleAssignment -Name:bralariaImpersonation -Role:ApplicationImpersonation -User:""" & .User & """"
                tbEWSSettingsUrl.Text = .EWSSettingsUrl
                cbUseSSL2010.Checked = .UseSSL2010
                txtHideCategoryMail.Text = .HideCategoryMail
                chkAllowDelegate.Checked = .AllowDelegateAccess
                txtGroupDelegate.Text = .GroupDelegate
                txtGroupTemplates.Text = .GroupTemplates
                txtDelegateConfig.Text = .DelegateConfig
                chkForwardADOnly.Checked = .ForwardOverADOnly
                chkForwardRuleAsAttachment.Checked = .ForwardInRuleAsAttachent
                chkDeleteADForwardingToo.Checked = .DeleteADForwardingToo
                chkAutoSyncAd2Contact.Checked = .AutoSyncAd2Contact
                Dim syncdate As Date
                ' The last sync date is cut by character position: day from 0–1, month from 3–4,
                ' year from 6–9, so "dd.MM.yyyy" fits. An empty or shorter string is skipped; a
                ' non-numeric string throws and ends the fill here.
                If Not String.IsNullOrEmpty(.AD2ContactLastSyncDate) AndAlso .AD2ContactLastSyncDate.Length >= 10 Then
                    syncdate = DateSerial(CInt(.AD2ContactLastSyncDate.Substring(6, 4)), CInt(.AD2ContactLastSyncDate.Substring(3, 2)), CInt(.AD2ContactLastSyncDate.Substring(0, 2)))
                End If
                cbAllowUserFa.Checked = .allowAccessToFAUser
                cbAllowUserDelegate.Checked = .allowAccessToDelegate
                cbShowMeButton.Checked = .showMeButton
                ' The required-field colour comes from RColor, not from the settings object.
                ColorBnRequired.SelectedColor = RColor

                tbGroupADFilter1.Text = .GroupADFilter1
                tbGroupADFilter2.Text = .GroupADFilter2
                tbGroupADFilter3.Text = .GroupADFilter3

                chkNRoS.Checked = .NoReadOnStartup
                chkNoControlPanel.Checked = .UserDialogNCP
                txtGALDisplay.Text = .GALDisplay
                txtAdminpass.Text = .AdminPass
                txtName.Text = .Name
                txtEMail.Text = .EMail
                tbClpAdmin.Text = .ClpAdmin
                tbClpUser.Text = .ClpUser
                tbMoreDomains.Text = .MoreDomains
                chkAllowTimelineforEveryone.Checked = .AllowTimeLine
                chkSubjectFromList.Checked = .SubjectOnlyFromList
                tbDaydifference.Text = .Dayfinder.ToString
                ' The appointment duration and the load ranges before and after are set straight
                ' as numeric control values.
                iudDuration.Value = .maxAppointmentDuration
                iudLoadBevoreMonth.Value = .maxLoadBevoreMonth
                iudLoadAfterMonth.Value = .maxLoadAfterMonth
                iudLoadBevoreItems.Value = .maxLoadBevoreItems
                cboWeekstart.SelectedIndex = .StartDayOfWeek
                ' An empty working-days value is replaced by 5 before display, and the default is
                ' written back into the global settings.
                If String.IsNullOrEmpty(.DaysOfWeek) Then .DaysOfWeek = 5
                tbWorkingdays.Text = .DaysOfWeek.ToString
                chkSetOnly.Checked = .SetOnly
                chkSetPublic.Checked = .SetPublic
                chkSetLocal.Checked = .SetLocal
                chkResetOofRules.Checked = .chkResetOofRules
                cbMultiServer.Checked = .MultiServer
                txtDFStr.Text = .DateFormatString
                txtPublic.Text = .PublicFolder
                txtPublicArt.Text = .PublicText
                TextBoxName.Text = .INI_Username
                ' Shows the quantity set from the service response when the check above succeeded;
                ' otherwise it shows the stored value.
                TextBoxUsers.Text = .INI_Quantity.ToString
                TextBoxSerial.Text = .INI_Serial
                NumericUpDown1.Value = .INI_MaintenanceDuration

                chkAllowEMail.Checked = .AllowEMailAccess
                txtGroup.Text = .AllowEMailAccessGroup
                chkShowCalendarOptions.Checked = .ShowCalendarOptions
                chkAllowRecurrenceApps.Checked = .AllowRecurrenceApps
                chkSendDelegateReport.Checked = .SendDelegateReport
                chkAllowTask.Checked = .AllowTask
                chkAllowCalendar.Checked = .AllowCalendar
                chkShowADPickerBn.Checked = .ShowADPickerBn
                chkShowCNOUSelector.Checked = .ShowCNOUSelector
                chkShowADGroupSelector.Checked = .ShowADGroupSelector
                chkShowOUSelector.Checked = .ShowOUSelector
                ' The worker count is shown as control text rather than as a numeric value.
                bgwUpDown.Text = .BgwWorkersCount
                cbWLBActive.Checked = .WLBActive
                cbWLBAllowPrivate.Checked = .WLBAllowPrivate
                tbWLBGroup.Text = .WLBGroup
                chkLowerCaseMail.Checked = .LowerCaseMail
                chkSaveOOFState.Checked = .SaveOOFState
                cbHideUserPreview.Checked = .HideUserPreview
                txtTemplateDir.Text = .TemplateDir
                txtShutdown.Text = .Shutdown
                chkSendLogsbyMail.Checked = .MailLogsOverMail
                cbLogsJustOnError.Checked = .SendLogJustOnError
                tbMailSrv.Text = .MailServer
                tbeMailUsr.Text = .MailUser
                tbeMailPass.Text = .MailPass
                tbeMailFrom.Text = .MailFrom
                tbeMailTO.Text = .MailTo
                tbeMailSubject.Text = .MailSubject
                chkAllowScheduledDate.Checked = .AllowScheduled
                chkAllowTemplateInDate.Checked = .AllowDateTemplate
                chkPublicFolderIsRessource.Checked = .PublicFolderIsRessourceMailbox
                ' An empty extension attribute defaults to "15" and, like the working days, is
                ' stored back into the global settings.
                If String.IsNullOrEmpty(.xtensionAttribut) Then .xtensionAttribut = "15"
                tbextension.Text = .xtensionAttribut
            End With
            ' Runs only after every control has been filled without an exception.
            ReadUsers()
            ' Resetting the flag after the fill leaves the page unmodified, even though the fill
            ' itself changed many controls. CheckButtonState then sees that clean state.
            SomeChanged = False
            CheckButtonState()

        Catch Ex As Exception
            ' Logs the full exception text. The page keeps whatever values were set before the
            ' failure.
            Log.Error(": InitMe: " & Ex.ToString)

        End Try
    End Sub
    Private Sub ReadUsers()
    End Sub
End Class
