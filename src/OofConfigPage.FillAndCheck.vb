' Copies the configuration page's control values into the shared settings objects, checks the
' required connection fields, keeps required-field colours and button states in step with the
' checkboxes, and rebuilds public-folder date entries from stored appointments. Fill writes to
' both gSettings.GlobalSettings and mySettingsOof, passes credential fields through
' CryptEncrypt.PassWord_Crypt, and puts defaults into empty numeric boxes. The shared change
' handlers set SomeChanged and rerun CheckButtonState only after StartupComplete is True, so
' values loaded at startup do not count as edits. CheckButtonState paints required fields with
' whatever RColor holds, which Fill sets from the colour picker. Appointments2Folders loads
' appointments through gSettings.cWS and writes each one that has an Exchange ID to the public
' folder when SetPublic is on.
Imports System.ComponentModel.DataAnnotations
Imports System.DirectoryServices
Imports System.IO
Imports System.Net.Http
Imports System.Security
Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.UI.WebControls
Imports NLog
Imports SautinSoft
Imports Telerik.Web.UI
Imports System.Web.Caching
Imports System.Web.SessionState
Imports System.Web.UI.HtmlControls
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports Newtonsoft.Json


Partial Public Class OofConfigPage
    Inherits BasePage

#Region "Methods"

    ''' <summary>
    ''' Reads every setting from its control, with no validation of its own. Check is the separate
    ''' gate for the required fields. Several settings go to both stores, for example UseOauth and
    ''' INI_CloudUAO, or IsCIPVerified and INI_CloudISV, so both must be kept in step when a field
    ''' is added.
    ''' </summary>
    Public Sub Fill()

        NoExchange = cbNoOwnExchange.Checked
        mySettingsOof.INI_NoExchange = NoExchange
        mySettingsOof.INI_NoActiveDirectory = cbNoOwnAD.Checked

        With gSettings.GlobalSettings
            .LicenceFromCICloudPortal = cbLicenceFromCICloudPortal.Checked
            mySettingsOof.INI_CloudAIC = cbAllInsideCICloudPortal.Checked
            ' Fill re-disables this checkbox each time it runs, just as CheckButtonState does, so
            ' the user can never toggle it from the page.
            cbAllInsideCICloudPortal.Enabled = False
            mySettingsOof.INI_CloudUAO = cbUseOauth.Checked
            .UseOauth = cbUseOauth.Checked
            .IsCIPVerified = cbIsCIPVerified.Checked
            mySettingsOof.INI_CloudISV = cbIsCIPVerified.Checked
            .CustomerID = tbCustomerID.Text

            mySettingsOof.INI_CloudMode = cbCloudMode.Checked
            mySettingsOof.INI_UpdateCheckAuto = cbUpdateCheckAuto.Checked

            Dim cECPassEd As New CryptEncrypt

            mySettingsOof.INI_CloudServerUser = cECPassEd.PassWord_Crypt(tbCUser.Text)

            ' An empty password box leaves the stored cloud password unchanged instead of clearing
            ' it. tbPassword and tbWebCode follow the same rule, while the proxy user and password
            ' are always overwritten, even with an encrypted empty value.
            If Not String.IsNullOrEmpty(tbCPass.Text) Then mySettingsOof.INI_CloudServerPass = cECPassEd.PassWord_Crypt(tbCPass.Text)
            mySettingsOof.INI_CloudServerDomain = tbCDomain.Text
            mySettingsOof.INI_CloudServerServer = tbCServer.Text
            mySettingsOof.INI_CloudGroup = tbcGroup.Text
            mySettingsOof.INI_UseTLS12 = cbUseTLS12.Checked
            If Not String.IsNullOrEmpty(tbWebCode.Text) Then
                .WebCode = tbWebCode.Text
                mySettingsOof.INI_CloudWCC = cECPassEd.PassWord_Crypt(tbWebCode.Text)
            End If

            ' INI_CloudWCI is the encrypted form of the same customer ID that is stored in plain
            ' text as CustomerID.
            mySettingsOof.INI_CloudWCI = cECPassEd.PassWord_Crypt(tbCustomerID.Text)

            mySettingsOof.INI_ProxyServerUser = cECPassEd.PassWord_Crypt(tbProxyUser.Text)
            mySettingsOof.INI_ProxyServerPass = cECPassEd.PassWord_Crypt(tbProxyPassword.Text)

            mySettingsOof.INI_Loglevel = cboLoglevel.SelectedIndex
            .Domain = tbDomain.Text
            .User = tbUser.Text
            If Not String.IsNullOrEmpty(tbPassword.Text) Then .Password = tbPassword.Text
            .ExchangeServer = tbExchangeServer.Text

            .EWSMail = tbEWSMail.Text
            .EWSServerUrl = tbEWSServerUrl.Text
            .EWSSettingsUrl = tbEWSSettingsUrl.Text
            .UseSSL2010 = cbUseSSL2010.Checked

            .HideCategoryMail = txtHideCategoryMail.Text
            .AllowDelegateAccess = chkAllowDelegate.Checked
            .GroupDelegate = txtGroupDelegate.Text
            .GroupTemplates = txtGroupTemplates.Text

            ' When the box is empty, the default of six 3s is written back into the control as
            ' well, so the page shows the value that was saved.
            If txtDelegateConfig.Text = "" Then txtDelegateConfig.Text = "3;3;3;3;3;3"
            .DelegateConfig = txtDelegateConfig.Text
            .ForwardOverADOnly = chkForwardADOnly.Checked
            .ForwardInRuleAsAttachent = chkForwardRuleAsAttachment.Checked

            .DeleteADForwardingToo = chkDeleteADForwardingToo.Checked
            .AutoSyncAd2Contact = chkAutoSyncAd2Contact.Checked
            .allowAccessToFAUser = cbAllowUserFa.Checked
            .allowAccessToDelegate = cbAllowUserDelegate.Checked
            .showMeButton = cbShowMeButton.Checked
            .GroupADFilter1 = tbGroupADFilter1.Text
            .GroupADFilter2 = tbGroupADFilter2.Text
            .GroupADFilter3 = tbGroupADFilter3.Text

            RColor = ColorBnRequired.SelectedColor
            ' The colour is stored as the decimal string of its signed ARGB integer. For example,
            ' opaque white is 0xFFFFFFFF, which is stored as "-1".
            .RequiredColor = RColor.ToArgb.ToString
            .NoReadOnStartup = chkNRoS.Checked
            .UserDialogNCP = chkNoControlPanel.Checked
            .GALDisplay = txtGALDisplay.Text

            ' The server version is fixed here and does not depend on any control.
            .ExchangeSrvVersion = "2010"

            .AdminPass = txtAdminpass.Text.ToString
            .Name = txtName.Text.ToString
            .EMail = txtEMail.Text.ToString

            .ClpAdmin = tbClpAdmin.Text
            .ClpUser = tbClpUser.Text

            .MoreDomains = tbMoreDomains.Text
            .AllowTimeLine = chkAllowTimelineforEveryone.Checked
            .SubjectOnlyFromList = chkSubjectFromList.Checked

            ' An empty box takes the default of 30. Convert.ToInt32 throws FormatException for a
            ' non-numeric one.
            If String.IsNullOrEmpty(tbDaydifference.Text) Then
                tbDaydifference.Text = "30"
            End If
            ' Convert.ToInt32 throws FormatException for a non-numeric entry such as "3a". Fill
            ' then stops partway, and the fields assigned before this line have already been
            ' changed.
            .Dayfinder = Convert.ToInt32(tbDaydifference.Text)
            .maxAppointmentDuration = iudDuration.Value
            .maxLoadBevoreMonth = iudLoadBevoreMonth.Value
            .maxLoadAfterMonth = iudLoadAfterMonth.Value
            .maxLoadBevoreItems = iudLoadBevoreItems.Value
            .StartDayOfWeek = cboWeekstart.SelectedIndex
            ' Same pattern as the day difference: an empty box becomes 5, both in the control and
            ' in DaysOfWeek.
            If String.IsNullOrEmpty(tbWorkingdays.Text) Then
                tbWorkingdays.Text = "5"
            End If
            .DaysOfWeek = Convert.ToInt32(tbWorkingdays.Text)


            .SetOnly = chkSetOnly.Checked
            .SetPublic = chkSetPublic.Checked
            .SetLocal = chkSetLocal.Checked
            .chkResetOofRules = chkResetOofRules.Checked
            .MultiServer = cbMultiServer.Checked
            ' Whatever is written to MultiServer is mirrored into the INI AutoDiscover flag.
            mySettingsOof.INI_AutoDiscover = .MultiServer
            .DateFormatString = txtDFStr.Text.ToString
            .PublicFolder = txtPublic.Text.ToString
            .PublicText = txtPublicArt.Text.ToString
            .INI_Username = TextBoxName.Text
            If String.IsNullOrEmpty(TextBoxUsers.Text) Then
                TextBoxUsers.Text = "10"
            End If
            ' An empty user count defaults to 10. Any non-numeric text throws FormatException.
            .INI_Quantity = Convert.ToInt32(TextBoxUsers.Text)
            .INI_Serial = TextBoxSerial.Text

            .AllowEMailAccess = chkAllowEMail.Checked
            .AllowEMailAccessGroup = txtGroup.Text.ToString
            .ShowCalendarOptions = chkShowCalendarOptions.Checked
            .AllowRecurrenceApps = chkAllowRecurrenceApps.Checked
            .SendDelegateReport = chkSendDelegateReport.Checked
            .AllowTask = chkAllowTask.Checked
            .AllowCalendar = chkAllowCalendar.Checked
            .ShowADPickerBn = chkShowADPickerBn.Checked
            .ShowCNOUSelector = chkShowCNOUSelector.Checked
            .ShowADGroupSelector = chkShowADGroupSelector.Checked
            .ShowOUSelector = chkShowOUSelector.Checked

            If String.IsNullOrEmpty(bgwUpDown.Text) Then
                bgwUpDown.Text = "9"
            End If
            ' Unlike the other numeric boxes, this one uses CInt, which throws
            ' InvalidCastException rather than FormatException when the text is not a number. An
            ' empty box first becomes 9.
            .BgwWorkersCount = CInt(bgwUpDown.Text)

            'WLB
            .WLBActive = cbWLBActive.Checked
            .WLBAllowPrivate = cbWLBAllowPrivate.Checked
            .WLBGroup = tbWLBGroup.Text

            '[Menu]

            .LowerCaseMail = chkLowerCaseMail.Checked
            .SaveOOFState = chkSaveOOFState.Checked
            .HideUserPreview = cbHideUserPreview.Checked
            .TemplateDir = txtTemplateDir.Text

            ' Because of Trim, a box that holds only spaces counts as empty and is replaced by the
            ' literal default. Otherwise the text is stored untrimmed.
            If String.IsNullOrEmpty(txtShutdown.Text.Trim) Then
                txtShutdown.Text = "Betriebsruhe"
                .Shutdown = "Betriebsruhe"
            Else
                .Shutdown = txtShutdown.Text
            End If

            .MailLogsOverMail = chkSendLogsbyMail.Checked
            .SendLogJustOnError = cbLogsJustOnError.Checked
            .MailServer = tbMailSrv.Text
            .MailUser = tbeMailUsr.Text
            .MailPass = tbeMailPass.Text
            .MailFrom = tbeMailFrom.Text
            .MailTo = tbeMailTO.Text
            .MailSubject = tbeMailSubject.Text

            .AllowScheduled = chkAllowScheduledDate.Checked
            .AllowDateTemplate = chkAllowTemplateInDate.Checked
            .PublicFolderIsRessourceMailbox = chkPublicFolderIsRessource.Checked
            .xtensionAttribut = tbextension.Text

            'Maintenance
            .INI_MaintenanceDuration = Convert.ToInt32(NumericUpDown1.Value)

        End With
    End Sub

    ''' <summary>
    ''' Returns False and moves focus to the first empty required field, in this order: Exchange
    ''' server, user, password, domain. Only the first gap found gets focus. A field holding only
    ''' spaces counts as empty.
    ''' </summary>
    Private Function Check() As Boolean
        ' The Exchange server is required only outside cloud mode. The user, password and domain
        ' are checked in both modes, whatever cbNoOwnAD says.
        If cbCloudMode.Checked = False AndAlso tbExchangeServer.Text.Trim = String.Empty Then
            tbExchangeServer.Focus()
            Return False
        ElseIf tbUser.Text.Trim = String.Empty Then
            tbUser.Focus()
            Return False
        ElseIf tbPassword.Text.Trim = String.Empty Then
            tbPassword.Focus()
            Return False
        ElseIf tbDomain.Text.Trim = String.Empty Then
            tbDomain.Focus()
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Recomputes colours and enablement from the current checkbox states alone, so it can run
    ''' after any single change without knowing which control fired.
    ''' </summary>
    Private Sub CheckButtonState()

        If SomeChanged = False Then
            bnSave.Enabled = False
        Else
            bnSave.Enabled = True
        End If
        bnSave.Enabled = True

        If Demoversion Then
            lblModeInfo.Text = "Trial Version"
        Else
            lblModeInfo.Text = "Registered Version"
        End If

        If cbAllInsideCICloudPortal.Checked Then

        End If


        ' These set the required colour on every field first. The cbNoOwnAD and cloud-mode
        ' branches below then overwrite some of them, so this order decides the final colours.
        tbEWSMail.BackColor = RColor
        tbUser.BackColor = RColor
        tbPassword.BackColor = RColor
        tbDomain.BackColor = RColor


        ' This runs before the cloud-mode block, so ticking No own Exchange also switches the
        ' Exchange fields below to the neutral colour within the same call.
        If cbNoOwnExchange.Checked = True Then
            cbCloudMode.Checked = True
        End If
        If cbNoOwnAD.Checked = True Then
            ' The background of tbEWSSettingsUrl serves as the neutral, not-required colour
            ' throughout this method.
            tbUser.BackColor = tbEWSSettingsUrl.BackColor
            tbPassword.BackColor = tbEWSSettingsUrl.BackColor
            tbDomain.BackColor = tbEWSSettingsUrl.BackColor
        Else
            tbUser.BackColor = RColor
            tbPassword.BackColor = RColor
            tbDomain.BackColor = RColor
        End If

        If cbCloudMode.Checked = True Then
            ' With OAuth, no cloud user or password is needed, so those fields lose the required
            ' colour.
            If cbUseOauth.Checked Then
                tbCUser.BackColor = tbEWSSettingsUrl.BackColor
                tbCPass.BackColor = tbEWSSettingsUrl.BackColor
            Else
                tbCUser.BackColor = RColor
                tbCPass.BackColor = RColor
            End If


            tbExchangeServer.BackColor = tbEWSSettingsUrl.BackColor
            tbEWSServerUrl.BackColor = tbEWSSettingsUrl.BackColor
            lblRequiredInputColor.BackColor = tbEWSSettingsUrl.BackColor

        Else
            tbCUser.BackColor = tbEWSSettingsUrl.BackColor
            tbCPass.BackColor = tbEWSSettingsUrl.BackColor


            tbExchangeServer.BackColor = RColor
            tbEWSServerUrl.BackColor = RColor


            lblRequiredInputColor.BackColor = RColor

        End If


        ' The portal-dependent options unlock only once the portal is verified. The connect button
        ' is the reverse: it is enabled exactly when the portal is not verified.
        btChangePortal.Enabled = cbIsCIPVerified.Checked
        cbAllInsideCICloudPortal.Enabled = False
        cbUseOauth.Enabled = cbIsCIPVerified.Checked
        cbLicenceFromCICloudPortal.Enabled = cbIsCIPVerified.Checked
        If cbIsCIPVerified.Checked = True Then
            btConnectPortal.Enabled = Not cbIsCIPVerified.Checked
        Else
            btConnectPortal.Enabled = True
        End If

        ' Each column is hidden when its matching "no own" checkbox is ticked.
        colExchangeServer.Visible = Not cbNoOwnExchange.Checked
        colActiveDirectory.Visible = Not cbNoOwnAD.Checked

    End Sub

    ''' <summary>
    ''' Passes the lowercased language to OofSubject.aspx through the session. Redirect with True
    ''' ends the current response, so no code runs after it.
    ''' </summary>
    Private Sub bnSubjectList_Click(sender As Object, e As System.EventArgs) Handles bnSubjectList.Click
        Session("SubjectLanguage") = cbLng.Text.ToLower
        Response.Redirect("OofSubject.aspx", True)
    End Sub

    ''' <summary>
    ''' One handler for many text boxes. The StartupComplete guard stops the page from marking
    ''' itself changed while controls are being filled with the stored settings.
    ''' </summary>
    Private Sub MyText_TextChanged(sender As Object, e As EventArgs) _
            Handles tbCustomerID.TextChanged, tbWebCode.TextChanged, tbCUser.TextChanged, tbCPass.TextChanged,
            tbCDomain.TextChanged, tbCServer.TextChanged, tbcGroup.TextChanged, tbPassword.TextChanged,
            tbDomain.TextChanged, tbExchangeServer.TextChanged, tbEWSMail.TextChanged, tbEWSServerUrl.TextChanged,
            tbWorkingdays.TextChanged, tbDaydifference.TextChanged, txtGroupTemplates.TextChanged, txtPublic.TextChanged,
            txtPublicArt.TextChanged, txtDFStr.TextChanged, txtGroup.TextChanged, txtHideCategoryMail.TextChanged,
            txtGroupDelegate.TextChanged, txtAdminpass.TextChanged, txtName.TextChanged, txtEMail.TextChanged,
            tbMoreDomains.TextChanged, txtTemplateDir.TextChanged, txtGALDisplay.TextChanged, tbextension.TextChanged,
            tbEWSSettingsUrl.TextChanged, tbClpAdmin.TextChanged, tbClpUser.TextChanged, tbProxyUser.TextChanged,
            tbProxyPassword.TextChanged, tbMailSrv.TextChanged, tbeMailUsr.TextChanged, tbeMailPass.TextChanged,
            tbeMailFrom.TextChanged, tbeMailTO.TextChanged, tbeMailSubject.TextChanged, TextBoxName.TextChanged,
            TextBoxUsers.TextChanged, TextBoxSerial.TextChanged

        If StartupComplete Then
            SomeChanged = True
            CheckButtonState()
        End If
    End Sub

    ''' <summary>
    ''' The checkbox equivalent of MyText_TextChanged. chkSwitchTempAppointmentOnCreate is listed
    ''' here, but Fill does not read it.
    ''' </summary>
    Private Sub MyCheck_Click(sender As Object, e As EventArgs) _
            Handles cbNoOwnExchange.Click, cbCloudMode.Click, cbNoOwnAD.Click, cbMultiServer.Click,
            cbUseTLS12.Click, cbUseSSL2010.Click, chkSetOnly.Click, chkAllowScheduledDate.Click,
            chkAllowTemplateInDate.Click, chkShowCalendarOptions.Click, chkSetLocal.Click, chkSetPublic.Click,
            chkSwitchTempAppointmentOnCreate.Click, chkAllowRecurrenceApps.Click, chkAllowEMail.Click,
            chkAllowDelegate.Click, chkSendDelegateReport.Click, chkSubjectFromList.Click, chkSaveOOFState.Click,
            chkAllowTimelineforEveryone.Click, cbHideUserPreview.Click, chkForwardADOnly.Click,
            chkForwardRuleAsAttachment.Click, chkDeleteADForwardingToo.Click, chkAutoSyncAd2Contact.Click,
            chkNRoS.Click, cbAllowUserFa.Click, cbShowMeButton.Click, cbAllowUserDelegate.Click,
            chkNoControlPanel.Click, chkLowerCaseMail.Click, chkResetOofRules.Click, chkShowADPickerBn.Click,
            chkShowCNOUSelector.Click, chkShowADGroupSelector.Click, chkShowOUSelector.Click, chkSendLogsbyMail.Click

        If StartupComplete Then
            SomeChanged = True
            CheckButtonState()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the PowerShell command shown in tbCMDLET, quoting the user name with Chr(34).
    ''' Unlike the shared handlers, it sets SomeChanged even before StartupComplete and does not
    ''' call CheckButtonState.
    ''' </summary>
    Private Sub tbUser_TextChanged(sender As Object, e As System.EventArgs) Handles tbUser.TextChanged
        tbCMDLET.Text = "New-ManagementRoleAssignment -Name:bralariaImpersonation -Role:ApplicationImpersonation -User:" & Chr(34) & tbUser.Text & Chr(34)
        SomeChanged = True
    End Sub

    Private Sub UiButton1_Click(sender As Object, e As EventArgs) Handles bnDefaultColor.Click
        ' Only changes the picker. RColor and the field colours update the next time Fill and
        ' CheckButtonState run.
        ColorBnRequired.SelectedColor = System.Drawing.Color.PaleGreen
    End Sub

    ''' <summary>
    ''' A failure to load appointments resets the list to empty and rethrows with the message only.
    ''' Failures after that point are logged, not raised. So a True result means only that the load
    ''' succeeded, not that every appointment was written.
    ''' </summary>
    Public Function Appointments2Folders() As Boolean
        Log.Debug("Appointments2Folders")
        Try
            gSettings.CurrentUser_Appointments = gSettings.cWS.Service_Appointments_Get("")
        Catch ex As Exception
            gSettings.CurrentUser_Appointments = New List(Of UserPropertiesInfo)
            Throw New Exception(ex.Message.ToString)
        End Try

        Try
            Log.Debug("Appointment-Count: {0}", gSettings.CurrentUser_Appointments.Count)
            ' The list is read by index from gSettings on each pass, so other code must not
            ' replace CurrentUser_Appointments while this loop runs.
            For i As Integer = 0 To gSettings.CurrentUser_Appointments.Count - 1
                Log.Debug("Handle: {0} -of- {1}", i + 1, gSettings.CurrentUser_Appointments.Count)
                Dim myAppi = gSettings.CurrentUser_Appointments.Item(i)

                Log.Debug("Appointment: {0} {1} {2}", myAppi.SAMAccountName, myAppi.From, myAppi.To)

                ' Appointments whose account is not found, or has no mail address, are logged and
                ' skipped.
                Dim xuser As OofUser = UserFromAnyWhere.Instance.GetUserBysAmAccountName(myAppi.SAMAccountName)


                If xuser IsNot Nothing Then

                    If String.IsNullOrEmpty(xuser.Mail) = False Then
                        myAppi.eMail = xuser.Mail

                        'Update Datefolder!
                        If String.IsNullOrEmpty(gSettings.CurrentUser_Appointments.Item(i).ExchangeID) = False Then
                            Try
                                ' This overwrites the shared selected user for each appointment.
                                ' After the loop, mySelected_user is left at the last user
                                ' processed.
                                gSettings.mySelected_user = xuser
                                Dim cUR As New UserResource(gSettings.mySelected_user)
                                Dim myRep As New clsOoFReplacement
                                ' Appointments of type 2 are never written to the public folder,
                                ' and nothing is written while PublicFolder is empty.
                                If gSettings.GlobalSettings.SetPublic = True And myAppi.AppointmentType <> 2 Then
                                    If gSettings.GlobalSettings.PublicFolder <> String.Empty Then
                                        ' The public text has its variables replaced for this
                                        ' user. The appointment's notes are appended in square
                                        ' brackets, so the notes "Vacation" become "<replaced
                                        ' text> [Vacation]".
                                        Dim myText As String = myRep.ReplaceTxTVariable(gSettings.mySelected_user, gSettings.GlobalSettings.PublicText, True, gSettings.GlobalSettings)
                                        Try
                                            cUR.DateToPublicFolder2010(gSettings.CurrentUser_Appointments.Item(i).ExchangeID,
                                                                                myAppi.From, myAppi.To, myText & " [" & myAppi.Notes & "]", myAppi.OutOfOffice, gSettings.globalRecurrence, myAppi.UserTimezone)
                                        Catch ex As Exception
                                            ' A failure for one appointment is logged and the loop
                                            ' moves on to the next one.
                                            Log.Debug("MBox 183: " + ex.ToString)
                                        End Try
                                    End If
                                End If

                            Catch ex As Exception

                            End Try

                        End If


                    Else
                        Log.Debug(String.Format("ERROR: Xuser {0} Mail is empty -  Check Active Directory for its account", myAppi.SAMAccountName))
                    End If

                Else
                    Log.Debug(String.Format("ERROR: Xuser {0} is nothing -  Check Active Directory for its account", myAppi.SAMAccountName))
                End If
            Next

        Catch ex As Exception
            Log.Debug(String.Format("Appointments2Folders {0}", ex.Message))
        End Try
        Log.Debug("End Appointments2Folders")

        Return True
    End Function


    ''' <summary>
    ''' Return value and exceptions from Appointments2Folders are not handled here, so a load
    ''' failure propagates out of the click event.
    ''' </summary>
    Private Sub UiButton2_Click(sender As Object, e As EventArgs) Handles bnStartRecreate.Click
        Appointments2Folders()
    End Sub

#End Region

End Class
