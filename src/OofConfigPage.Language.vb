' Sets the visible wording of the options page to English or German. The one method reads the
' startup language from modBase.mySettingsOof and runs one of two branches. Each branch only
' assigns literal strings to the Text properties of labels, check boxes, radio buttons, buttons,
' group boxes and panel headers. It reads no data and keeps no state apart from the controls it
' writes. Every line dereferences a control field, so the method must run after the page's
' controls exist. Any code that later sets the same Text properties overrides what it wrote.
Imports System.DirectoryServices
Imports System.Data.SqlClient
Imports System.Threading
Imports Telerik.Web.UI
Imports Telerik.Web.UI.ButtonsSkins
Imports System.Web.Configuration
Imports System.Drawing
Imports System.Data
Imports System.ComponentModel
Imports System.IO
Imports HtmlToRtfNamespace
Imports galnetix.modBase
Imports Telerik.Web.UI.GridExcelBuilder
Imports galnetix.modExchangeService
Imports NLog
Imports Microsoft.Graph
Partial Public Class OofConfigPage
    Inherits BasePage

    ''' <summary>
    ''' The language is chosen once per call. The wording is fixed in the code, not looked up in
    ''' resources at run time, so adding a control or changing a caption means editing both branches
    ''' by hand. Calling it again is harmless, because each assignment simply replaces the previous
    ''' text.
    ''' </summary>
    Private Sub SetLanguage()
        ' This is a case-insensitive prefix test using the invariant culture. "en", "EN-us" and
        ' "english" all select the English branch. "de-DE", an empty string or any other value
        ' falls through to German. If the setting were Nothing, StartsWith would throw
        ' NullReferenceException, so the settings must be loaded before this method is called.
        If modBase.mySettingsOof.INI_StartUpLanguage.StartsWith("en", StringComparison.InvariantCultureIgnoreCase) Then
            ' The page title is set first here, but the German branch sets it in the middle. Order
            ' does not matter, because no assignment reads another control.
            Title = "Options"

            ' Captions for shutdown, for the radio buttons that open template and group
            ' configuration, for the save button and for the TLS option. Only Text changes;
            ' Checked and selection states are left as they are.
            Me.lbltxtShutdown.Text = "Shutdown:"
            Me.rbConfigTemplates.Text = "Templates..."
            Me.rbConfigGroups.Text = "Groups..."
            Me.bnSave.Text = "Save"
            cbUseTLS12.Text = "Use TLS 1.2"

            ' Captions for the background worker, WLB and cloud-portal licensing options. As
            ' everywhere in this method, the check boxes get only their caption, not a value.
            Me.lblbgwUpDown.Text = "Backgroundworker:"
            Me.cbWLBActive.Text = "Activate WLB"
            Me.cbWLBAllowPrivate.Text = "Allow private"
            Me.lblWLBGroup.Text = "Only AD Group:"
            Me.lblhlptbWLBGroup.Text = "On empty Group all users have access!"
            Me.lblCloudConnect.Text = "CI-Cloud-Portal connection"
            Me.cbNoOwnExchange.Text = "No own Exchange Server"
            Me.cbLicenceFromCICloudPortal.Text = "Get Licence over CI-Cloud-Portal"
            Me.cbAllInsideCICloudPortal.Text = "All Data inside CI-Cloud-Portal"
            Me.cbNoOwnAD.Text = "No own Active Directory"
            Me.cbUseOauth.Text = "Use Office365 authentication (Oauth)"
            Me.cbIsCIPVerified.Text = "Verified at CI-Cloud-Portal"
            Me.lblCustomerID.Text = "Customer-ID:"
            Me.lblWebCode.Text = "WebCode:"
            Me.cbUpdateCheckAuto.Text = "Check for new Updates at startup (recommended)"
            Me.lblMoreDomains.Text = "Other Domains:"

            ' Captions for re-creating appointments and for parameter help. The sample switch
            ' strings are shown as literal text only; nothing in this method parses or checks
            ' them.
            Me.bnStartRecreate.Text = "Start"
            Me.lblReCreate.Text = "Re-Create Appointments in Public-Folder (Delete Appointments in that Folder before!)"
            Me.lblParamInfo1.Text = "See user manual, chapter PARAMETERS AND FUNCTIONS, for a list of all possible parameters."
            Me.lblParamInfo2.Text = "Separate parameters by semicolon (;)"
            Me.lblParamInfo3.Text = "Parameters you specify here have the highest priority; higher than command line parameters."
            Me.lblParamInfo4.Text = "Parameters for Admin-View: "
            Me.lblParamInfo5.Text = "Sample: /ncp;/fwr;/sta;/sar;/ncp"
            Me.lblParamInfo6.Text = "Parameters for Userdialog-View:  (if selected at login-form or startet with /userdialog parameter)"
            Me.lblParamInfo7.Text = "Sample: /ncp;/fwr;/sta;/sar;/ncp"
            ' Captions for the proxy and connection credentials, which use a separate set of user,
            ' password, domain and server labels from the Exchange service account further down.
            Me.lblProxyUser.Text = "Proxy-User:"
            Me.lblProxyPassword.Text = "Proxy-Password:"
            Me.lblcuser.Text = "User:"
            Me.lblcpass.Text = "Password:"
            Me.lblcdomain.Text = "Domain:"
            Me.lblcserver.Text = "Server:"
            ' Captions for Exchange connection and feature options. bnSubjectList gets "..." only
            ' in this branch.
            Me.cbCloudMode.Text = "Service Mailbox is located in Office 365"
            Me.bnSubjectList.Text = "..."
            Me.cbUseSSL2010.Text = "Secure Socket Layer (SSL/https)"
            Me.cbHideUserPreview.Text = "Hide Preview-Form for userdetails"
            Me.cbMultiServer.Text = "Use Autodiscover"
            Me.chkAllowCalendar.Text = "Calendar"
            Me.chkAllowDelegate.Text = "Allow access to delegate-rights"
            Me.chkAllowEMail.Text = "Allow access to E-Mails"
            Me.chkAllowScheduledDate.Text = "Allow Timebased Schedule"
            Me.chkAllowTask.Text = "Tasks"
            Me.chkAllowTemplateInDate.Text = "Allow Template-Select in Schedule"
            Me.chkAllowTimelineforEveryone.Text = "Allow Timeline for all Users (otherwise authenticated Users)"
            Me.chkLowerCaseMail.Text = "Lower Case Mail"
            Me.chkPublicFolderIsRessource.Text = "Ressource Mailbox (E-Mail Adress)"
            Me.chkResetOofRules.Text = "Reset OOF-Rules"
            Me.chkSaveOOFState.Text = "Save OOF-State (oofstate)"
            Me.chkSendDelegateReport.Text = "Send Report to User when Delegate changed"
            Me.chkSendLogsbyMail.Text = "Send Log by E-Mail"
            Me.cbLogsJustOnError.Text = "Send just on error"
            Me.chkSetLocal.Text = "Save Appointment in personal Folder"
            Me.chkSetOnly.Text = "Set only. OOF-State not deactivate"
            Me.chkSetPublic.Text = "Save Appointment in public Folder / Ressource Mailbox"
            Me.chkShowADGroupSelector.Text = "ADGroup-Selector"
            Me.chkShowADPickerBn.Text = "AD-Picker"
            Me.chkShowCalendarOptions.Text = "Show Calendar-Options in Schedule"
            Me.chkShowCNOUSelector.Text = "CNOU-Selector"
            Me.chkShowOUSelector.Text = "OU-Selector"
            Me.chkSubjectFromList.Text = "allow Subject only from list"
            ' Captions for the administrator and license fields. lblTextBoxSerial and
            ' lblTextBoxName are assigned only in the English branch.
            Me.lblAdminpass.Text = "Adminpassword:"
            Me.lblTextBoxSerial.Text = "Serial:"
            Me.lblTextBoxName.Text = "Username:"
            Me.lblDaydifference.Text = "Daydifference:"
            Me.lblWeekstart.Text = "Weekstart:"
            Me.lblWorkingday.Text = "Workingdays:"
            Me.lblMaxAppLength.Text = "Max. Appointment Duration:"
            ' The limits written in these captions (6 months, 22 months in total, 100 items, 0
            ' meaning all) are display text. This method does not apply them to any input.
            Me.lblMonth.Text = "month (max. 6, def. 6)"
            Me.lblLoadBevoreMonth.Text = "Show before today:"
            Me.lblLoadAfterMonth.Text = "Show after today:"
            Me.lblLoadBevoreItems.Text = "Show before today (0=all):"
            Me.lbl1LoadAfterMonth.Text = "(month, max. 22 in sum)"
            Me.lbl1LoadBevoreItems.Text = "(Items, max. 100)"
            Me.chkSwitchTempAppointmentOnCreate.Text = "Switch temporary Appointments on create/change"
            Me.chkAllowRecurrenceApps.Text = "Allow Recurrence-Appointments"
            Me.lbltxtPublic.Text = "Public Folder:"
            ' lblDateTimePicker1, lblNumericUpDown1 and lblExchangeVersion are set only in this
            ' branch.
            Me.lblDateTimePicker1.Text = "Date:"
            Me.lblNumericUpDown1.Text = "Maintenance:"
            Me.lbltxtPublicArt.Text = "Entry-Text:"
            Me.lblName.Text = "Name for Help:"
            Me.lblExchangeVersion.Text = "Version:"
            Me.lbltxtDFStr.Text = "Date-Format:"
            Me.lblhlptxtDFStr.Text = "Sample: dd.MM.yyyy OR  dddd, dd MMM yyyy"

            ' The "Only AD Group" caption and its empty-group hint recur on separate control pairs
            ' for the general, template, delegate and WLB sections. Changing that wording means
            ' editing every pair in both branches.
            Me.lbltxtGroup.Text = "Only AD Group:"
            Me.lblhlptxtGroup.Text = "On empty Group all users have access!"
            Me.lbltxtGroupTemplates.Text = "Only AD Group:"
            Me.lblhlptxtGroupTemplates.Text = "On empty Group all users have access!"
            Me.lblEMail.Text = "E-Mail for Help:"
            Me.lbltxtTemplateDir.Text = "Template-Folder:"
            ' Captions for the mail report. The two example addresses are hint text shown next to
            ' the To and From fields.
            Me.lblhlpMailTo.Text = "Example: Administrator@Yourcompany.com"
            Me.lblMailSrv.Text = "Server or IP:"
            Me.lblMailTo.Text = "To:"
            Me.lblMailUsr.Text = "User:"
            Me.lblhlpMailSubject.Text = "E-Mail Subject STARTS with this words."
            Me.lblMailPass.Text = "Password"
            Me.lblhlpMailFrom.Text = "Example: Administrator@Yourcompany.com"
            Me.lblMailFrom.Text = "From:"
            Me.lblMailSubject.Text = "Subject:"
            Me.lblhlptxtHideCategoryMail.Text = "On empty Category all Items visible!"
            Me.lbltxtHideCategoryMail.Text = "Hide Category:"
            Me.lblhlptxtGroupDelegate.Text = "On empty Group all users have access!"
            Me.lbltxtGroupDelegate.Text = "Only AD Group:"
            Me.lbltxtDelegateConfig.Text = "Configuration:"
            ' lbltbextension has no German counterpart in this method.
            Me.lbltbextension.Text = "extensionAttribut:"

            ' Captions for the Exchange service account. The domain caption here is plain, while
            ' the German branch adds "(FQDN)". lblExchangeServer is set only in this branch.
            Me.lblDomain.Text = "Domain:"
            Me.lblPassword.Text = "Password:"
            Me.lblUser.Text = "User:"
            Me.lblExchangeServer.Text = "Exchange server:"
            Me.lbltbEWSServerUrl.Text = "Server-URL:"

            ' lblTextBoxUsers is set only in this branch. The version radio button shows the same
            ' text in both languages.
            Me.lblTextBoxUsers.Text = "User Quantity:"
            Me.rbExchange2010.Text = "2019 / 2016 / 2013 / 2010"
            ' Captions for group boxes and panel headers. These assignments are unqualified, while
            ' earlier ones use Me.; both refer to the same page fields.
            gbButtons.Text = "Buttons"
            pnlHeaderBasic.Text = "Basic Settings"
            pnlHeaderCalendar.Text = "Calendar"
            pnlHeaderAdministrator.Text = "Administrator"
            rbConfigUsers.Text = "Users..."
            pnlHeaderRegistration.Text = "License"
            pnlHeaderAccess.Text = "Access"
            pnlHeaderExtend.Text = "Extended"
            pnlHeaderReport.Text = "Report"
            lblRequiredInputColor.Text = "Input required"
            gbGlobalSettings.Text = "Global settings"
            gbMore.Text = "Features"
            lblColorRequired.Text = "Required color:"

            ' Captions for forwarding, AD contact sync, startup switches and user access. The
            ' switch names in parentheses (nros, ncp) stay the same across languages.
            chkForwardADOnly.Text = "Forward just over Active Directory. No Rules."
            chkForwardRuleAsAttachment.Text = "Forward as Attachment in Rule."
            chkDeleteADForwardingToo.Text = "On deactivate forwarding delete Inbox-Rule and AD"
            chkAutoSyncAd2Contact.Text = "Sync AD -> contact automatically."
            lblLastSync.Text = "Last sync:"
            lblGalDisplay.Text = "GAL-Display:"
            chkNRoS.Text = "No Read on StartUp (nros)"
            chkNoControlPanel.Text = "No control panel (ncp)"
            cbAllowUserFa.Text = "Allow user access to Full Access users"
            cbAllowUserDelegate.Text = "Allow user access to Delegate"
            cbShowMeButton.Text = "Show 'Me' Button"
            gbServiceMailbox.Text = "Service Mailbox"
            gbCMDLet.Text = "Use this CMDLET for Exchange-Management-Shell"

            ' The group slots are numbered in the caption text itself, so a further slot needs its
            ' own line in each branch.
            lblGroup1.Text = "Group 1:"
            lblGroup2.Text = "Group 2:"
            lblGroup3.Text = "Group 3:"
        Else
            'deutsch

            lbltxtShutdown.Text = "Betriebsruhe:"
            ' Any language value that does not start with "en" ends up here, so German is the
            ' fallback. This branch does not set bnSubjectList, chkLowerCaseMail,
            ' chkShowADPickerBn, lblTextBoxSerial, lblTextBoxName, lblDateTimePicker1,
            ' lblNumericUpDown1, lblExchangeVersion, lbltbextension, lblExchangeServer or
            ' lblTextBoxUsers. Those controls keep whatever text they already have.
            rbConfigTemplates.Text = "Vorlagen..."
            rbConfigGroups.Text = "Gruppen..."
            bnSave.Text = "Speichern"
            ' lblCloudConnect comes earlier here than in the English branch. Since each line is
            ' independent, the different order has no effect.
            lblCloudConnect.Text = "CI-Cloud-Portal Verbindung"
            cbUseTLS12.Text = "Verwende TLS 1.2"

            ' Background worker, WLB and cloud-portal captions. WebCode stays the same as in
            ' English.
            lblbgwUpDown.Text = "Hintergrundprozesse:"
            cbWLBActive.Text = "WLB aktivieren"
            cbWLBAllowPrivate.Text = "Private erlauben"
            lblWLBGroup.Text = "Nur AD Gruppe:"
            lblhlptbWLBGroup.Text = "Bei leerer Gruppe erhalten alle Benutzer Zugriff!"
            cbNoOwnExchange.Text = "Kein eigener Exchange Server"
            cbLicenceFromCICloudPortal.Text = "Lizenz über CI-Cloud-Portal verwalten"
            cbAllInsideCICloudPortal.Text = "Alle Daten liegen im CI-Cloud-Portal"
            cbNoOwnAD.Text = "Kein eigenes Active Directory"
            cbUseOauth.Text = "Verwende Office365 Authentifizierung (Oauth)"
            cbIsCIPVerified.Text = "Am CI-Cloud-Portal angemeldet"
            lblCustomerID.Text = "Kunden-ID:"
            lblWebCode.Text = "WebCode:"
            cbUpdateCheckAuto.Text = "Auf Aktualisierungen prüfen beim Programmstart (empfohlen)"
            lblMoreDomains.Text = "Weitere Domänen:"

            ' The page title is set mid-branch. As an independent assignment, its position changes
            ' nothing.
            Title = "Optionen"

            bnStartRecreate.Text = "Start"
            lblReCreate.Text = "Erzeuge Termine in öffentlichem Ordner neu. (Löschen Sie die Termine dort vorher!)"
            ' Parameter help. The lblParamInfo3 caption leaves out the English comparison with
            ' command-line parameters and states only that these parameters have the highest
            ' priority.
            lblParamInfo1.Text = "Siehe Benutzerhandbuch, Kapitel PARAMETER UND FUNKTIONEN, für eine vollständige Liste möglicher Parameter."
            lblParamInfo2.Text = "Trennen Sie einzelne Parameter durch Semikolon (;)"
            lblParamInfo3.Text = "Die hier definierten Parameter haben die höchste Priorität."
            lblParamInfo4.Text = "Parameter für Admin-Ansicht: "
            lblParamInfo5.Text = "Beispiel: /ncp;/fwr;/sta;/sar;/ncp"
            lblParamInfo6.Text = "Parameter für Benutzer-Ansicht:  (wenn mit /userdialog gestartet oder über Login-Maske ausgewählt.)"
            lblParamInfo7.Text = "Beispiel: /ncp;/fwr;/sta;/sar;/ncp"
            ' Proxy and connection credential captions, matching the English set label for label.
            lblProxyUser.Text = "Proxy-Benutzer:"
            lblProxyPassword.Text = "Proxy-Passwort:"
            lblcuser.Text = "Benutzer:"
            lblcpass.Text = "Passwort:"
            lblcdomain.Text = "Domain:"
            lblcserver.Text = "Server:"

            ' Captions for Exchange connection options. "Secure Socket Layer (SSL/https)" is the
            ' same in both languages.
            cbCloudMode.Text = "Service Mailbox befindet sich in Office 365"
            cbUseSSL2010.Text = "Secure Socket Layer (SSL/https)"
            cbHideUserPreview.Text = "Keine Vorschau für Benutzerinformation anzeigen"
            cbMultiServer.Text = "Verwende Autodiscover"
            ' Captions for features and access. The German delegate report caption adds an
            ' "(Exchange 2010)" suffix that its English counterpart does not have.
            chkAllowCalendar.Text = "Kalender"
            chkAllowDelegate.Text = "Erlaube Zugriff auf Stellvertreter-Berechtigungen"
            chkAllowEMail.Text = "Erlaube Zugriff auf E-Mails "
            chkAllowScheduledDate.Text = "Erlaube Zeitgesteuerte Terminplanung"
            chkAllowTask.Text = "Aufgaben"
            chkAllowTemplateInDate.Text = "Erlaube Vorlagenauswahl in Terminplanung"
            chkAllowTimelineforEveryone.Text = "Zeitlinie für jeden Aktivieren (sonst nur authentifizierte Benutzer)"
            chkPublicFolderIsRessource.Text = "Ressource Mailbox (E-Mail Adresse)"
            chkResetOofRules.Text = "OOF-Regeln zurücksetzen"
            chkSaveOOFState.Text = "OOF-Status sichern (oofstate)"
            chkSendDelegateReport.Text = "Bei Stellvertreter-Änderungen Report an Benutzer senden (Exchange 2010)"
            chkSendLogsbyMail.Text = "Sende Logs per E-Mail"
            cbLogsJustOnError.Text = "Nur bei Fehler senden"
            chkSetLocal.Text = "Termine in persönlichen Kalender setzen"
            chkSetOnly.Text = "Nur setzen, OOF Status nicht deaktivieren"
            chkSetPublic.Text = "Termine in öffentlichen Kalender setzen / in Ressourcen Mailbox setzen"
            chkShowADGroupSelector.Text = "ADGroup-Auswahl"
            chkShowCalendarOptions.Text = "Kalender Optionen in Terminplanung anzeigen"
            chkShowCNOUSelector.Text = "CNOU-Auswahl"
            chkShowOUSelector.Text = "OU-Auswahl"
            chkSubjectFromList.Text = "Betreff nur aus Liste erlauben"
            lblAdminpass.Text = "Adminpasswort:"
            ' Calendar captions. These keep the same figures as the English branch, so changing a
            ' limit in the wording means updating both places.
            lblDaydifference.Text = "Tagedifferenz:"
            lblWeekstart.Text = "Wochenstart:"
            lblWorkingday.Text = "Arbeitstage:"
            lblMaxAppLength.Text = "Max. Termin-Dauer:"
            ' "Std." in this caption corresponds to "def." in the English caption. As in English,
            ' the month and item limits are text only.
            lblMonth.Text = "Monate (Max. 6, Std. 6)"
            lblLoadBevoreMonth.Text = "Anzeigen vor Heute:"
            lblLoadAfterMonth.Text = "Anzeigen nach Heute:"
            lblLoadBevoreItems.Text = "Anzeigen vor Heute (0=alle):"
            lbl1LoadAfterMonth.Text = "(Monate, max. 22 in Summe)"
            lbl1LoadBevoreItems.Text = "(Elemente, max. 100)"
            chkSwitchTempAppointmentOnCreate.Text = "Schalte temporäre Termine beim Erstellen/Ändern."
            chkAllowRecurrenceApps.Text = "Erlaube Serien-Termine"
            lbltxtPublic.Text = "Öffentl. Kalender:"
            lbltxtPublicArt.Text = "Eintrag-Text:"
            lblName.Text = "Name für Hilfe:"
            lbltxtDFStr.Text = "Datum-Format:"
            ' The date-format sample keeps the same pattern strings as English; only the joining
            ' word changes.
            lblhlptxtDFStr.Text = "Beispiel: dd.MM.yyyy ODER  dddd, dd MMM yyyy"

            ' The same empty-group hint is repeated on the general and template pairs, as in the
            ' English branch.
            lbltxtGroup.Text = "Nur AD Gruppe:"
            lblhlptxtGroup.Text = "Bei leerer Gruppe erhalten alle Benutzer Zugriff!"
            lbltxtGroupTemplates.Text = "Nur AD Gruppe:"
            lblhlptxtGroupTemplates.Text = "Bei leerer Gruppe erhalten alle Benutzer Zugriff!"

            ' Mail report captions. The example addresses are identical to the English ones.
            lblEMail.Text = "E-Mail für Hilfe:"
            lbltxtTemplateDir.Text = "Vorlagen-Verzeichnis:"
            lblhlpMailTo.Text = "Beispiel: Administrator@Yourcompany.com"
            lblMailSrv.Text = "Server oder IP:"
            lblMailTo.Text = "An:"
            lblMailUsr.Text = "Benutzer:"
            lblhlpMailSubject.Text = "E-Mail Betreff startet mit diesen Worten"
            lblMailPass.Text = "Passwort:"
            lblhlpMailFrom.Text = "Beispiel: Administrator@Yourcompany.com"
            lblMailFrom.Text = "Von:"
            lblMailSubject.Text = "Betreff:"

            ' Captions for category hiding and delegate access. Only the hint wording differs from
            ' English; the control pairs are the same.
            lblhlptxtHideCategoryMail.Text = "Bei leerer Kategorie werden alle angezeigt!"
            lbltxtHideCategoryMail.Text = "Kategorie ausblenden:"
            lblhlptxtGroupDelegate.Text = "Bei leerer Gruppe erhalten alle Benutzer Zugriff!"
            lbltxtGroupDelegate.Text = "Nur AD Gruppe:"
            lbltxtDelegateConfig.Text = "Konfiguration:"

            ' Exchange service account captions. Only the German domain caption asks for an FQDN.
            ' There is no German line for lblExchangeServer.
            lblDomain.Text = "Domäne (FQDN):"
            lblPassword.Text = "Passwort:"
            lblUser.Text = "Benutzer:"
            lbltbEWSServerUrl.Text = "Server-URL:"

            ' Captions for group boxes and panel headers. pnlHeaderReport keeps "Report" in both
            ' branches.
            gbButtons.Text = "Schaltflächen"
            rbExchange2010.Text = "2019 / 2016 / 2013 / 2010"
            pnlHeaderBasic.Text = "Basis Einstellungen"
            pnlHeaderCalendar.Text = "Kalender"
            pnlHeaderAdministrator.Text = "Administrator"
            rbConfigUsers.Text = "Benutzer..."
            pnlHeaderRegistration.Text = "Lizenz"
            pnlHeaderAccess.Text = "Zugriff"
            pnlHeaderExtend.Text = "Erweitert"
            pnlHeaderReport.Text = "Report"
            lblRequiredInputColor.Text = "Eingabe erforderlich"
            gbGlobalSettings.Text = "Globale Voreinstellungen"
            gbMore.Text = "Funktionen"
            lblColorRequired.Text = "Farbe erforderlich:"
            ' Forwarding, sync, startup switch and access captions. The nros and ncp tags match
            ' the English branch.
            chkForwardADOnly.Text = "Weiterleitungen nur über Active Directory (AD). Keine Regeln."
            chkForwardRuleAsAttachment.Text = "Weiterleitung in Regel als Anlage."
            chkDeleteADForwardingToo.Text = "Beim deaktivieren einer Weiterleitungs-Regel auch im AD zurücksetzen"
            chkAutoSyncAd2Contact.Text = "Synchronisiere AD -> Kontakt automatisch."
            lblLastSync.Text = "Letzter Abgleich:"
            lblGalDisplay.Text = "GAL-Anzeige:"
            chkNRoS.Text = "Beim Start keine Benutzer einlesen (nros)"
            chkNoControlPanel.Text = "Keine Details - Mittleres Panel ausblenden (ncp)"
            cbAllowUserFa.Text = "Zugriff für Benutzer auf seine Vollzugriff-Benutzer erlauben"
            cbAllowUserDelegate.Text = "Zugriff für Benutzer auf Stellvertreter erlauben"
            cbShowMeButton.Text = "'Mich' Schaltfläche anzeigen"
            gbServiceMailbox.Text = "Service Mailbox"
            gbCMDLet.Text = "Verwenden Sie dieses CMDLET für die Exchange-Management-Shell"

            ' Group slot captions, in the same numbered form as the English branch.
            lblGroup1.Text = "Gruppe 1:"
            lblGroup2.Text = "Gruppe 2:"
            lblGroup3.Text = "Gruppe 3:"
        End If
    End Sub

End Class
