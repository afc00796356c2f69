Imports Microsoft.VisualBasic
Imports System.Exception
Imports System.IO
Imports System.Xml

''' <summary>
''' Holds every interface text of the site as one private String field per text, read back by
''' LngString key through ReturnLngString. The English text is the field initializer. The
''' constructor replaces it either with German literals or with values from a language XML file. The
''' class is not partial and only the constructor assigns these fields, so an instance's texts are
''' fixed once it is built.
''' </summary>
Public Class clsLanguageStringContainer

#Region "Properties - Fehlermeldungen"
	''' <summary>
	''' Field names double as the key strings passed to GetLngValue and, nearly everywhere, as the
	''' LngString member names. Renaming a field therefore means renaming the matching key string,
	''' the element in each language file and the enum member, or the lookup loses that text.
	''' </summary>
	Private FreeBusySameTime As String = "The selected representative has inside the same absence period at least one appointment with absence"
	Private FreeBusyCheckOK As String = "Free/busy of the selected representative checked. No conflict."
	Private FreeBusyReadState As String = "Read free/busy of the selected representative..."
	Private FreeBusyError As String = "Can't read free/busy of the selected representative."
	Private Startdatepast As String = "Startdate is in the past."
	Private EndatemustbegreaterthenStartdate As String = "Endate must be greater then Startdate."
	Private Endatemaximummonthreached As String = "Endate maximum +11 month reached."
	Private ErrorinRecurevery As String = "Error in Recur every."
	Private NoWeekdayselected As String = "No Weekday selected."
	Private EmailEmptyOrInvalid As String = "Invalid eMail Adress"
	Private AppointmentWithoutSeries As String = "This Appointment is without time series"
	Private AppointmentWithSeries As String = "This Appointment have a time series."
	Private AppointmentWithSeriesNoEdit As String = "This Appointment have a time series. Edit not possible."
	Private MainSettingsNotFound As String = "Mainsettings not found. Please contact your responsible IT Service Desk."
	Private ContactServiceDesk As String = "Please contact your responsible IT Service Desk."
	Private sof As String = "of"
	Private Aborted As String = "Aborted"
	Private Author2 As String = "Author (can read and create items)" 'D: Bearbeiter (Elemente lesen und erstellen)
	Private backToVersion As String = "Go back to the previous version or extend your support in order to use this version." 'D: Wechseln Sie zurück auf die vorherige Version bzw. verlängern Sie Ihren Support, um diese Version einsetzen zu können.
	Private calculate As String = "calculating..." 'D: berechne....
	Private Cancelled As String = "Cancelled" 'D: Abbruch
	Private CanSetOnlyFullDay As String = "You can set only Full-day-Appointments to Out-of-Office State"
	Private CantSelectYourself As String = "Can 't select yourself in forwarding. Please change." 'D: Sie können sich nicht selbst für eine Weiterleitung auswählen.
	Private contact As String = "Our contact details can be found at www.vendor-support.example"
	Private ContactSupport As String = "Contact our Support."
	Private CouldNotDeleteInPersonal As String = "Item could not be deleted in personal folder." 'D: Termin konnte nicht im persönlichen Ordner gelöscht werden.
	''' <summary>
	''' The trailing vbTab is part of the returned text, so anything appended after it starts after
	''' a tab. The German value assigned in the constructor has no tab.
	''' </summary>
	Private CouldNotDeleteInPublic As String = "Item could not be deleted in public folder." & vbTab 'D: Termin konnte nicht im öffentlichen Ordner gelöscht werden.
	Private CouldNotSetInPersonal As String = "Could not set Item in personal folder"
	Private CouldNotSetInPublic As String = "Could not set Item in public folder"
	Private CurrentDayinRange As String = "In Schedule is current day or any setting that should switch now." 'D: Der Termin enthält den heutigen Tag bzw. eine Anforderung diesen bereits jetzt umzustellen.
	Private DataBaseNotFound As String = "Database not found!" 'D: Datenbank wurde nicht gefunden!
	Private DateNotInRange As String = "The Schedule-Range does not include current day. Change state to inside office?" 'D: Der zu aktualisierende Termin enthält den heutigen Tag nicht. Soll der Status auf Anwesend gesetzt werden?
	Private DateTodeleteIncludeCurrent As String = "The date to delete include current day. Change state to inside office?" 'D: Der zu löschende Termin enthält den heutigen Tag.Soll der Status auf Anwesend gesetzt werden?
	''' <summary>
	''' The text starts with an apostrophe, so it closes a name that the text placed before it
	''' opened.
	''' </summary>
	Private DirCIManager As String = "' located at galveno-manager directory!" 'D: ' im Verzeichnis galveno-manager!
	Private DownloadAborted As String = "Download aborted" 'D: Download abgebrochen
	''' <summary>
	''' Ends with a tab in English only; the German value has none.
	''' </summary>
	Private DownloadErrorOccured As String = "An error occurred while downloading file. Possibe causes:" & vbTab  'D: Es ist ein Fehler aufgetreten. Mögliche Ursachen:
	Private DownloadFileNotExist As String = "1) File doesn't exist"  'D: Datei existiert nicht. (Prüfen Sie ob es ein Versionsupdate gibt!)
	Private Downloading As String = "Downloading" 'D: Download
	Private DownloadServerError As String = "2) Remote server error" 'D: Remote-Server Fehler
	Private Downloadspeed As String = "Download speed:" 'D: Download - Geschwindigkeit
	''' <summary>
	''' Ends with a tab in English only; the German value has none.
	''' </summary>
	Private DownloadSuccesfull As String = "Successfully downloaded" & vbTab 'D: Download erfolgreich
	''' <summary>
	''' Ends with a tab in English only; the German value has none.
	''' </summary>
	Private Editor3 As String = "Editor (can read, create and modify items)" & vbTab 'D: Stufe 3 (Elemente lesen, erstellen und ändern)
	Private ErrorDeleteTemplate As String = "The template was not deleted due to an error." 'D: Die Vorlage konnte nicht gelöscht werden.
	Private ErrorInfo As String = "Error" 'D: Fehler
	Private ErrorInitZip As String = "Init of ZIP-Modul failed!" 'D: Init des ZIP-Modul fehlgeschlagen!
	Private File As String = "File" 'D: Datei
	''' <summary>
	''' {0} is a composite-format placeholder. If the text is filled with String.Format, every
	''' translation must keep {0}, because String.Format throws FormatException when a placeholder
	''' index has no matching argument.
	''' </summary>
	Private File0NotFound As String = "File {0} not found!" 'D: Die Datei {0} wurde nicht gefunden!
	Private FileNotFound As String = "File not found:" 'D: Datei nicht gefunden:\t
	Private Filesize As String = "File size:" 'D: Dateigröße
	Private FolderEditorNotFound As String = "Der Ordner 'Editor' wurde nicht gefunden!"
	Private ForwardIsAlreadyActive As String = "Forwarding is already active. Do you wish to deactivate it?" 'D: Eine Weiterleitung ist derzeit aktiv. Möchten Sie diese deaktivieren?
	Private Forwarduserrequired As String = "Select a Delegate is required" 'D: Die Auswahl einer Vertretung ist erforderlich
	Private Friday As String = "Friday" 'D: Freitag
	Private sFrom As String = "from" 'D: von
	''' <summary>
	''' Three placeholders, with {2} after the period. Formatted with "01.03", "05.03" and "", it
	''' gives "From 01.03 to 05.03. " with a trailing space. The German value keeps all three
	''' indices, and a language file has to do the same.
	''' </summary>
	Private From0To1 As String = "From {0} to {1}. {2}" 'D: Von {0} bis {1}.
	Private Info As String = "Information" 'D: Hinweis
	''' <summary>
	''' Two placeholders, {0} before and {1} after the verb. A translation may reorder them but must
	''' keep both indices.
	''' </summary>
	Private InfoForwardinfo As String = "{0} forward to {1}" 'D: {0} Weiterleitung an {1}
	Private InitServiceMailboxError As String = "Error: Connection to service mailbox failed. Check credentials." 'D: Fehler: Keine Verbindung zur Service Mailbox. Prüfen Sie die Zugangsdaten & Einstellungen.
	Private Insert1Char As String = "Please enter at least one character for the search." 'D: Geben Sie mindestens 1 Zeichen für die Suche ein.
	Private InstallComponent As String = "Install required components by start of" 'D: Installieren Sie die fehlenden Komponenten duch Starten von
	Private InvalidUrl As String = "Please insert valid URL for download" 'D: Keine gültige URL für den Download
	Private ItemCantbeadded As String = "This item can't be added." 'D: Dieser Eintrag kann nicht hinzugefügt werden.
	Private ItemCantbeupdated As String = "This item can't be updated." 'D: Dieser Eintrag kann nicht aktualisiert werden.
	Private LicenceExpired0 As String = "You are using a version of your current license expires." 'D: Sie verwenden eine Version, für die Ihr aktueller Lizenzkey abgelaufen ist.
	Private LicenceVaildto As String = "Your license is valid up to and including the following version:" 'D: Ihr Lizenzkey ist bis einschliesslich folgender Version gültig:
	Private LicenceX1 As String = "You have a trial license that has expired." 'D: Sie haben eine vorläufige Lizenz, die abgelaufen ist.
	Private LicenceX2 As String = "If your payment has been received, was sent an unrestricted license key." 'D: Sofern Ihre Zahlung eingegangen ist, wurde ein unbeschränkter Lizenzschlüssel versendet.
	Private Lizences As String = "Licences" 'D: Lizenzen
	Private Load As String = "Load" 'D: Lade
	Private LocalVersion As String = "Local Version:" 'D: Lokale Version:
	Private Loginfailedheader As String = "Login failed" 'D: Login fehlgeschlagen
	Private LogonAsAdmin As String = "Logon with 'Admin'." 'D: Melden Sie sich mit 'Admin' an. / Logon with 'Admin'.
	Private Mailbox As String = "Mailbox" 'D: Postfach
	Private Mailboxes As String = "Mailboxes" 'D: Postfächer
	Private MailboxWithout As String = "Mailbox: <without>" 'D: Postfach: <ohne>
	Private Monday As String = "Monday" 'D: Montag
	''' <summary>
	''' MsgError and ErrorInfo, MsgInformation and Info, and MsgQuestion and Question hold the same
	''' English word under separate keys. Each pair needs two entries in a language file. In German,
	''' MsgInformation is "Information" but Info is "Hinweis".
	''' </summary>
	Private MsgError As String = "Error" 'D: Fehler
	Private MsgInformation As String = "Information" 'D: Hinweis
	Private MsgQuestion As String = "Question" 'D: Frage
	Private NoADConnection As String = "No connection to Active Directory." 'D: Keine Verbindung zum Active Directory.
	Private None0 As String = "None" 'D: Keine
	Private NotAZipFile As String = "Invalid Zip-File:" 'D: Ungültige Zip-Datei:
	Private NoTemplateSetManually As String = "No template exist. Set State Manually." 'D: Es existiert keine Vorlage. Ändern Sie den Status manuell.
	Private NotFound As String = "not found." 'D: nicht gefunden.
	Private OneTier As String = "One Tier" 'D: Eine Anzeige
	Private OOFtemplateIsEmpty As String = "Template is empty or not exist." 'D: Vorlage ist leer oder existiert nicht.
	Private OOFtemplateNotFound As String = "Template not found. Please ensure availability." 'D: Die angebene Vorlage wurde nicht gefunden. Stellen Sie sicher, dass diese existiert.
	Private OutOfOffice As String = "Out-Of-Office" 'D: Out of Office
	Private Path As String = "Path" 'D: Pfad
	Private PIA1 As String = "A required component 'PIA' needs to be installed" 'D: Es ist erforderlich eine Komponente 'PIA' zu installieren.
	Private PIA2 As String = "Will you do this automatically?" 'D: Möchten Sie dies automatisch tun?
	Private PIAFile As String = "'vs90_piaredist.exe' located at galveno-manager directory!" 'D:  'vs90_piaredist.exe' im Verzeichnis galveno-manager!
	Private PIAHeader As String = "Missed component" 'D: Fehlende Komponente
	Private PleaseSelectSubject As String = "Please select out of office category for display in calendar and in other applications (e.g. Outlook)."
	Private PleaseSelectTemplate As String = "Please select template from list." 'D: Bitte wählen Sie eine Vorlage aus der Liste.
	Private PleaseSelectUser As String = "Please select User" 'D: Wählen sie einen Benutzer
	Private Question As String = "Question" 'D: Frage
	Private ReadDatesInfo As String = "Reading Dates" 'D: Lese Termine
	Private ReadForwardingInfo As String = "Reading forwarding information" 'D: Lese Weiterleitungs-Information
	Private ReadMailboxes As String = "Reading Mailboxes and Groups..." 'D: Postfächer und Gruppen werden eingelesen...
	Private ReadOoFState As String = "Reading Out-of-Office state" 'D: Lese Abwesendheits-Status
	Private ReadUserData As String = "Reading User-Data..." 'D: Benutzerdaten werden eingelesen...
	Private RepresentativeRights As String = "Representative Rights for" 'D: Stellvertreter-Rechte für
	Private Reviewer1 As String = "Reviewer (can read items)" 'D: Stufe 1 (Elemente lesen)
	Private Saturday As String = "Saturday" 'D: Samstag
	Private SaveForwardInfo As String = "Saving forwarding information" 'D: Weiterleitungs-Information speichern
	Private SaveOoFState As String = "Saving oof state" 'D: Abwesendheits-Status speichern
	Private Saveto As String = "Save to:" 'D: Speichern
	Private ScheduleConfilctswithItem As String = "Schedule item conficts with following items:" 'D: Der Termin erzeugt einen Konflikt mit folgenden Einträgen:
	Private ScheduleConfilctswithExist As String = "Schedule item conficts with a exist item!" 'D: Der Termin erzeugt einen Konflikt mit einem bereits vorhandenen!
	Private NoTimeDifference As String = "Scheduled Appointment may not have same start and endtime" ' D: Termin darf nicht gleiche Start und Endzeit haben.
	''' <summary>
	''' The month count comes in as {0} instead of being written into the text. A translation must
	''' keep the placeholder so the count still appears.
	''' </summary>
	Private MaximumRangeReached As String = "Max. time duration of {0} month reached" ' D: Max. Zeitraum von {0} Monaten überschritten
	Private CheckConflicts As String = "Check conflicts, please wait..." ' D: Prüfe auf Überschneidungen. Bitte warten...
	Private ScheduleConfilctswithExistEndDatechanged As String = "Schedule item conficts with a exist item! Enddate was changed."
	Private SelectUserFirst As String = "Please Select a Forward-User" 'D: Bitte wählen Sie einen Weiterleitungs-Benutzer
	Private SetStateManually As String = "Set State Manually." 'D: Setzen Sie den Abwesendheitsstatus manuell.
	Private sGroup As String = "Group" 'D: Gruppe
	Private ShouldIChangeorRefresh As String = "Should current state set to out of office?" 'D: Soll der Status auf Abwesend gesetzt werden bzw. eine Aktualisierung erfolgen?
	Private Subject As String = "Subject" 'D: Betreff
	Private Category As String = "Category" 'D: Kategorie
	Private Sunday As String = "Sunday" 'D: Sonntag
	Private TestFailed As String = "Test failed." 'D: Test gescheitert.
	Private TestSuccessfull As String = "Test successfully." 'D: Test erfolgreich.
	Private TheSelectedTemplate As String = "Selected Template" 'D: Die angegebene Vorlage
	Private thisIsVersion As String = "This Is Version" 'D: Bei dieser Version handelt es sich um:
	Private ThreeTiers As String = "Three Tiers" 'D: Drei Anzeigen
	Private Thuesday As String = "Tuesday" 'D: Dienstag
	Private Thursday As String = "Thursday" 'D: Donnerstag
	Private Today As String = "Today" 'D: Heute
	Private TwoTiers As String = "Two Tiers" 'D: Zwei Anzeigen
	Private UpdateAfterRestart As String = "Your software will be updated after next start." 'D: Ihre Software wird nach dem nächsten Start aktualisiert.
	Private UsernameOrPassWrong As String = "Wrong username or password." 'D: Benutzername oder Passwort falsch.
	Private VersionisUpToDate As String = "This version is already up to date." 'D: Diese Version ist bereits aktuell.
	Private WaitMessageHeader As String = "galveno-Out-of-Office Manager | Please wait..." 'D: galveno-Out-of-Office Manager | Bitte warten...
	Private WasNotFound As String = "was not found." 'D: wurde nicht gefunden.
	Private Wednesday As String = "Wednesday" 'D: Mittwoch
	''' <summary>
	''' Tree-node captions with their own keys. xtnGroupNode and sGroup both read "Group" in
	''' English, yet each needs its own entry in a language file.
	''' </summary>
	Private xtnGroupNode As String = "Group" 'popup in folder tree NC Command
	Private xtnOUNode As String = "OU" 'popup in Folder tree NC Command
	Private xtnRootNode As String = "Domain" 'Popup in folder tree NC Command
	Private xtnUserNode As String = "User" 'popup in folder tree NC Command
	Private InsertTemplateName As String = "Insert new template name" 'D: Bitte geben Sie den Namen der Vorlage ein
	Private CreateNewTemplate As String = "Create new template" '"Neue Vorlage erstellen"
	Private TemplateAlreadyExist As String = "Template already exist. Please insert another name." 'D: Vorlage existiert bereits. Bitte geben Sie einen anderen Namen an.
	Private TemplateAdded As String = "New template successfully added." 'D: Neue Vorlage wurde hinzugefügt.
	Private TemplateNotAdded As String = "Could not add template." 'D: Vorlage konnte nicht hinzugefügt werden.
	Private TemplateUpdated As String = "Template was successfully updated." 'D: Die Vorlage wurde aktualisiert.
	Private TemplateNotUpdated As String = "Could not update template." 'D: Die Vorlage konnte nicht aktualisiert werden.
	Private sDeleteQuery As String = "Delete?" 'D: löschen?
	Private deleteAskAppointment As String = "Delete Appointment?" 'D: Termin Löschen?
	Private deleteAskAppointmentLine2 As String = "Note that deletes the entire appointment series with recurring appointments." 'D: Beachten Sie das die komplette Terminserie gelöscht wird.
	Private UserNotFound As String = "User not found." 'om commander
	Private UserAlreadyExists As String = "User already exists"
	Private UserNotFoundCheckMail As String = "User not found. Please check user name an primary e-mail address." 'om commander
	Private UserNotFoundinContact As String = "User not found in EWS Contact." 'om commander
	Private ReadAppointments As String = "Read appointments..." 'om commander
	Private ReadUsers As String = "Read users..." 'om commander
	Private notDefinedTemplateType As String = "Template Type incorrect, please select." 'Template View
	Private JustWithFullAccess As String = "You can only access users for which full access rights are granted." 'om commander
	Private UserHasNoAccess As String = "You were not assigned as user and therefore have no access to this software." 'om commander
	Private UserHasNoAccess1 As String = "Please contact:" 'om commander
	Private UserHasNoAccess2 As String = "Email:" 'om commander
	''' <summary>
	''' The doubled quote is VB escaping for a single quote character, so the returned text reads:
	''' Or login as "admin" user. In a language file the quote is written once.
	''' </summary>
	Private UserHasNoAccess3 As String = "Or login as ""admin"" user." 'om commander
	Private UserHasNoAccess4 As String = "The software ends now." 'D: Die Software wird beendet.
	Private lblForwardTo_OL As String = "@@empty"
	Private lblcbDeliverAndRedirect_OL As String = "@@empty"
	Private lblcbfwdInfoOnly_OL As String = "@@empty"
	Private lblNote_OL As String = "@@empty"
	Private msgDeleteAppointment As String = "Are you sure you want to delete this record(s)?"
	Private msgNoAppointmensFound As String = "No Appointments found."
	Private msgNoDataFound As String = "No data found." ' D: Keine Termine gefunden.
	Private lblmsgOtherMailBox As String = "Select mailbox:"
	Private lblmsgNoOtherMailBox As String = "You haven't access to any other mailbox. Contact your Service-Desk"
	Private lblmsgUserIsNothing As String = "User is Nothing" 'D: Benutzer ist 'Nothing'
	Private lblmsgActionHeaderOM As String = "Open another mailbox"
	Private msgOofsettingsNothing As String = "Oof-Settings are 'Nothing'" 'D Ooofstatus ist 'Nothing'
	Private msgLanguageFileNotExist As String = "LanguageFile not exist!"
	Private lblMsgSelectBeforeApply As String = "Select first, before click Apply"
	''' <summary>
	''' {0} stands for the mailbox and must survive in every translation.
	''' </summary>
	Private couldNotLogonToMailbox As String = "Could not Logon at Mailbox {0}" ' D: Anmeldung an Mailbox {0} fehlgeschlagen
	Private msgUsernameIsEmpty As String = "Username is empty" 'D Benutzername ist Leer
	Private msgForwardReqired As String = "Select a Delegate is required" 'D Die Angabe einer Stellvertretung ist erforderlich
	Private msgForwardPossible As String = "Select a Delegate is optional" ' D: Die Angabe einer Stellvertretung ist Optional.
	''' <summary>
	''' Single-letter markers that are identical in English and German. A language file can replace
	''' them like any other text.
	''' </summary>
	Private msgSymbolForSerialAppointment As String = "S"
	Private msgSymbolForMasterAppointment As String = "M"
	''' <summary>
	''' This entry holds a site path, not display text. English points to "/help.aspx" and German to
	''' "/help.html", and a language file can point to its own page.
	''' </summary>
	Private lblMsgHelpUrl As String = "/help.aspx" 'D: /help.html
	Private lblMsgDisplayAppointment As String = "Display Appointment"
	Private lblMsgEditAppointment As String = "Edit Appointment"
	Private lblMsgCreateAppointment As String = "Create new Appointment"
	Private lblMsgEditRecurringAppointment As String = "Edit Recurring Appointment"
	Private lblMsgCreateRecurringAppointment As String = "Create new Recurring Appointment"
	Private sStartDateAfterEndDate As String = "Error: Start date is after end date."
	''' <summary>
	''' The limit of 5 days is written into the text itself, as are the 20 occurrences in
	''' sOccurrences and the +11 months in sMaxDate and Endatemaximummonthreached. If any of these
	''' limits changes, the English, German and file texts each have to be edited. Only
	''' MaximumRangeReached takes its number as {0}.
	''' </summary>
	Private sSwitchDateTooEarly As String = "Warning: Switch date more than 5 days before start date. Please change."
	Private sSwitchDateAfterStart As String = "Error: ""Switch at"" date is after start date."
	Private InputRequired As String = "Input required" 'D: Eingabe erforderlich
	Private sSubject As String = "Subject" ' D: Betreff
	Private sMessage As String = "Message" 'D: Nachricht
	Private sSendFeedBack As String = "Send feedback" 'D: Feedback senden
	Private FeedbackWasSent As String = "Feedback was sent" 'D: Feedback wurde gesendet
	Private sHTMEditor As String = "HTM Editor" ' D: HTM Editor
	Private sHTMSource As String = "HTM Source" 'D: HTM Quellcode
	Private sUserHeader As String = "User" 'D: Benutzer
	Private sGroupsToShow As String = "Groups to show: (semicolon to separate)" ' D: Gruppen anzeigen (Semikolon als Trenner)
	Private sShowForwardPanel As String = "Show Forward-Panel" 'D: Weiterleitung anzeigen
	Private sShowAppointmentPanel As String = "Show Appointment-Panel" ' D: Termine anzeigen (Panel)
	Private sUserIsAdmin As String = "User is Admin" ' D: Benutzer ist Admin
	Private sBackToMe As String = "Back to Me" 'D: Zurück zu mir
	Private sInCopy As String = "copy" ' D: in Kopie
	Private sOOFTemplates As String = "OOF Templates" 'D: OOF Templates
	Private sDescription As String = "Description" 'D: Description
	Private sSettings As String = "Settings" ' D: Einstellungen
	Private sLanguange As String = "Language" ' D: Sprache
	Private sDesign As String = "Design" 'D: Design
	Private sAbout As String = "About" ' D: Info
	Private sSignOut As String = "Sign out" ' D: Abmelden
	Private sHome As String = "Home" 'D: Home
	Private sDashboard As String = "Dashboard" ' D: Übersicht
	Private sOtherMailbox As String = "Other Mailbox..." 'D: Anderes Postfach...
	Private sDelegates As String = "Delegates..." ' D: Stellvertreter...
	Private sOptionsGoto As String = "Options..." ' D: Optionen...
	Private sConfigureGroupsAndPrio As String = "Configure Groups and Prioity" 'D: Gruppen und Priorität konfigurieren
	Private sResult As String = "Result" 'D: Ergebnis
	Private sSeconds As String = "Seconds" 'D: Sekunden
	Private sPrio As String = "Prioity" 'D: Prio
	''' <summary>
	''' {0} stands for the configuration file. The companion text sConfigurationFilePathNotSet has
	''' no placeholder.
	''' </summary>
	Private sConfigurationFileNotFound As String = "Configuration - File {0} not found. Check correct path in web.config" 'D: Konfiguration - Datei {0} nicht gefunden. Korrekten Pfad in web.config prüfen.
	Private sConfigurationFilePathNotSet As String = "Configuration - File path not set. Check correct path in web.config" 'D: Konfiguration - Datei Pfad nicht gesetzt. Korrekten Pfad in web.config prüfen.
	''' <summary>
	''' The &lt;br/&gt; is HTML markup. It shows as a line break only where the text is written out
	''' without HTML encoding; where it is encoded, the characters appear literally. The German
	''' value carries the same markup.
	''' </summary>
	Private sSystemErrorServiceMailbox As String = "System Error: Could not initialize Servicemailbox. <br/> Please contact IT Service Desk / Administrator." 'D: System Fehler: Kann die Servicemailbox nicht initialisieren. <br/> Bitte den IT Service Desk / Administrator kontaktieren.
	Private sSearchDeputyNotPossible As String = "The search for the deputy was failed. The network is not available." 'D: Die Suche nach dem Stellvertreter konnte nicht durchgeführt werden. Es besteht keine Netzwerkverbindung.
	Private sContactServiceDesk As String = "Please contact your responsible IT Service Desk." 'D: Bitte wenden Sie sich an Ihren zuständigen IT Service Desk.
	Private sYourTimezone As String = "Your Timezone:" ' D: Ihre Zeitzone:
	Private sTimezone As String = "Timezone:" ' D: Zeitzone:
	Private sInOffice As String = "In Office" ' D: Anwesend / In Office
	Private sOutofOffice As String  = "Out of Office" ' D: Abwesend / Out of Office
	Private sScheduled As String = "Scheduled out of office" ' D: Nur in dieser Zeit Nachrichten senden
	Private sFromlbl As String = "From:" ' D: Von:
	Private sTo As String = "To:" ' D: Bis:
	Private sForward As String = "Forward to:" ' D: Weiterleiten an:
	Private sYes As String = "Yes" ' D: Ja
	Private sNo As String = "No" ' D: Nein
	Private sDetails As String = "Details" ' D: Details
	Private sAdd As String = "Add" ' D: Hinzufügen
	Private sNew As String = "New" ' D: Neu
	Private sNewSerie As String = "New Serie" ' D: Neue Serie
	Private sEdit As String = "Edit" ' D: Bearbeiten
	Private sDelete As String = "Delete" ' D: Löschen
	Private sNoRecordToDisplay As String = "No records to display." ' D: Keine Datensätze vorhanden.
	Private sStartDate As String = "Startdate" 'D: Startdatum
	Private sfromHeader As String = "From" ' D: Von
	Private sEndDate As String = "Enddate" 'D: Enddatum
	Private sToHeader As String = "To" 'D: Bis
	Private sInfo As String = "Info" ' D: Info
	Private sForwardHeader As String = "Forward" ' D: Weiterleitung
	Private sItemId As String = "ItemID" ' D: ID
	Private sShowOOFMessage As String = "Show out-of-office message"
	Private sSetOOFwithselectedAppointment As String = "Set out-of-office with selected appointment" 'D: Mit ausgewähltem Termin Abwesenheit setzen
	Private sStep1 As String = "Step 1" 'D: Schritt 1
	Private sStep2 As String = "Step 2" 'D: Schritt 2
	Private sStep3 As String = "Step 3" 'D: Schritt 3
	Private sNext As String = "Next" ' D: Weiter
	Private sPrevious As String = "Previous" ' D: Zurück
	Private sLast As String = "Last" ' D: Letzter
	Private sAllDayOOF As String = "All day - out Of office" ' D: Ganztägig abwesend / Out Of Office
	Private sAsterixInputrequired As String = "* Input required" ' D: * Eingabe erforderlich
	Private sNote As String = "Note:" 'D: Notiz:
	Private sSwitchAt As String = "Switch at:" ' D: Schalte am:
	Private sSwitchNow As String = "Now" ' D: Jetzt
	Private sAsterixSubject As String = "*Subject:" ' D: *Subject:
	Private sTemplate As String = "Template:" ' D: Vorlage:
	Private sTemplates As String = "Templates:" ' D: Vorlagen:
	Private sSelectDelegate As String = "Select Delegate" ' D: Stellvertretung auswählen
	Private sEMailsAreDeleted As String = "Emails are deleted" ' D: E-Mails werden gelöscht
	Private sDeliverAndRedirect As String = "Deliver message to both forwarding address and mailbox." ' D: Nachricht an Empfänger und alternativen Empfänger übermitteln.
	Private sInfoOnlyNoForward As String = "Informational only, no forwarding" ' D: Weiterleitung nur als Vertreterinformation. E-Mail nicht weiterleiten.
	Private sAsterix As String = "*"
	Private sDeliverToFwdAdessOnly As String = "Deliver message to forwarding address only." ' D: E-Mail weiterleiten.
	Private sThisViewShowJustCurrentState As String = "This view shows just current state." ' D: Diese Ansicht zeigt nur den aktuellen Status.
	Private sSendOutside As String = "Send reply to recipient outside my Organisation" ' D: Antworten an Absender außerhalb meiner Organisation senden
	Private sOptions As String = "Options" ' D: Optionen
	Private sRecipient As String = "Recipient" ' D: Empfänger
	Private sMessageInternal As String = "Message internal:" ' D: Interne Nachricht:
	Private sMessagelbl As String = "Message:" ' D: Nachricht:
	Private sUseSameMessage As String = "Use same Message for external and internal" ' D: Einheitliche Nachricht für extern und intern
	Private SearchTwoCharsMin As String = "Search (2 characters min)" ' D: Suche (min. 2 Zeichen)
	Private sDefault As String = "Default" ' D: Standard
	Private sJustCalendarEntry As String = "Just a Calendar-Entry" ' D: Nur Eintrag im Kalender anzeigen (public)
	Private sNoCalendarEntry As String = "No Calendar-Entry" ' D: Keine Kalender-Eintrag (public)
	Private sSendAll As String = "Send to all external recipients" ' D: Allen externen Absendern antworten
	Private sSendJustKnown As String = "Send just to recipients inside of contact-list" ' D: Antworten nur an Absender in meiner Kontaktliste senden
	Private sJustPreview As String = "Preview (Changes are not saved)" ' D: Vorschau (Änderungen werden nicht gespeichert)
	Private sCategory As String = "Category:" ' D: Kategorie:
	Private sUser As String = "User:" ' D: Benutzer:
	Private sUserEdit As String = "Edit user:" ' D: Benutzer bearbeiten:
	Private sUserAdd As String = "Add user:" ' D: Benutzer hinzufügen:
	Private sGroupAdd As String = "Add group" 'D: Gruppe hinzufügen
	Private sDaily As String = "Daily" ' D: Täglich
	Private sWeekly As String = "Weekly" ' D: Wöchentlich
	Private sbMonthly As String = "Monthly" ' D: Monatlich
	Private sStartDatelbl As String = "Start Date:" ' D: Start Datum:
	Private sOccurrences As String = "occurrences (max. 20)" ' D: vorkommen (max. 20)
	Private sMaxDate As String = "(max. +11 month)" ' D: (Max. +11 Monate)
	Private sEndAfter As String = "End after:" ' D: Endet nach:
	Private sEndBy As String = "End By:" ' D: Endet am:
	Private sDay As String = "Day" ' D: Tag
	Private sRecurEvery As String = "Recur every" ' D: Wiederhole jede
	Private sWeeksOn As String = "week(s) on:" ' D: Woche(n) am:
	Private sOfEvery As String = "of every" ' D: in jedem
	Private sMonth As String = "Month(s)" ' D: Monat(en)
	Private sEvery As String = "Every" ' D: Jeden
	Private sDays As String = "Day(s)" ' D: Tag(e)
	''' <summary>
	''' A second set of weekday names with keys of its own. A language file has to supply both
	''' Saturday and sSaturday, and likewise for the other days, because each field is looked up
	''' separately.
	''' </summary>
	Private sSaturday As String = "Saturday" ' D: Samstag
	Private sSunday As String = "Sunday" ' D: Sonntag
	Private sMonday As String = "Monday" ' D: Montag
	Private sTuesday As String = "Tuesday" ' D: Dienstag
	Private sWednesday As String = "Wednesday" ' D: Mittwoch
	Private sThursday As String = "Thursday" ' D: Donnerstag
	Private sFriday As String = "Friday" ' D: Freitag
	Private sCalendar As String = "Calendar" ' D: Kalender
	Private sTasks As String = "Tasks" ' D: Aufgaben
	Private sIncoming As String = "Inbox" ' D: Posteingang
	Private sContacts As String = "Contacts" ' D: Kontakte
	Private sNotes As String = "Notes" ' D: Notizen
	Private sJournal As String = "Journal" ' D: Journal
	Private sReceiveCopiesOfMeetingMessages As String = "Receive copies of Meetingmessages" 'D: Erhält Kopien der Besprechungsnachrichten
	Private sViewPrivateItems As String = "Representative allowed to view private items" ' D: Stellvertretung kann private Elemente sehen
	Private sSave As String = "Save" ' D: Speichern
	Private sOK As String = "OK" ' D: OK
	Private sClose As String = "Close" ' D: Schliessen
	Private sCancel As String = "Cancel" ' D: Abbrechen
	Private sApply As String = "Apply" ' D: Übernehmen
	Private sName As String = "Name" ' D: Name
	Private sEMail As String = "Email Adress" ' D: E-Mail Adresse
	Private sSelectUser As String = "Select user" ' D: Benutzer auswählen
	Private sPosition As String = "Position" ' D: Position
	Private sTelephone As String = "Telephone" ' D: Telefon
	Private sOffice As String = "Office" ' D: Büro
	Private sDepartment As String = "Department" ' D: Abteilung
	Private sCompany As String = "Company" ' D: Firma
	Private sAlias As String = "Alias" ' D: Alias
	Private sSelectFromGlobalAdressList As String = "Select name from Global Address List" 'D: Namen auswählen aus Globaler Adressliste
	Private sSearchMin2Chars As String = "For a search, enter at least 2 characters and click Start search" 'D: Für eine Suche geben Sie mindestens 2 Zeichen ein und klicken Sie auf Suche starten
	Private sSearchEmpty As String = "Empty search! Fill in Account or EMail"
	Private sGroupAlreadyExists As String = "Group already exists"
	Private sInvalidSearchInput As String = "Remove '<' and '>' inside User or Group"
	Private sGrpSearchEmpty As String = "Empty search! Fill in group name"
	Private sSearchlbl As String = "Search:" ' D: Suche:
	Private sMaxresults As String = "Max results:" ' D: Max Ergebnisse:
	Private sSearch As String = "Search" ' D: Suchen
	Private sStartSearch As String = "Start search" ' D: Suche starten
	Private sSearchRunning As String = "Searching..." ' D: Suche läuft...
	Private sGALAdmin As String = "Global Adress List (Admin)" ' D: Globale Adressliste (Administrator)
	Private sDelegatesUser As String = "Delegates (User)" ' D: Stellvertreter (Benutzer)
	Private sRequiredUsername As String = "Username required" ' D: Benuterzername ungültig
	Private sPasswordRequired As String = "Password required" ' D: Passwort erforderlich
	Private slogonlocalCred As String = "Logon with your local Credentials." ' D: Anmeldung am lokalen Konto.
	Private slogonO365cred As String = "Logon at your Office 365 Account." ' D: Anmeldung am Office 365 Konto.
	Private sUserName As String = "Username" ' D: Benutzername
	Private sEmailOrUserName As String = "Email address or username" ' D: E-Mail-Adresse oder Benutzername
	Private sPassword As String = "Password" ' D: Passwort
	Private sLogin As String = "Login" ' D: Anmelden
	Private sRememberMe As String = "Keep me signed in" ' D: Angemeldet bleiben
	Private sShowEmail As String = "Show email address" 'D: E-Mail Addresse anzeigen

#End Region

	''' <summary>
	''' Members get consecutive integer values from 0 in declaration order. That order differs from
	''' the field order and does not need to match it, because the lookup goes by member. A member
	''' that has no Case in GetReturnLngString returns "-NOT-FOUND-".
	''' </summary>
	Enum LngString
		sInvalidSearchInput
		sGroupAlreadyExists
		sSearchEmpty
		sGrpSearchEmpty
		UserEdit
		UserAlreadyExists
		UserAdd
		GroupsAdd
		FreeBusySameTime
		FreeBusyCheckOK
		FreeBusyReadState
		FreeBusyError
		Startdatepast
		EndatemustbegreaterthenStartdate
		Endatemaximummonthreached
		ErrorinRecurevery
		NoWeekdayselected
		EmailEmptyOrInvalid
		AppointmentWithoutSeries
		AppointmentWithSeries
		AppointmentWithSeriesNoEdit
		MainSettingsNotFound
		ContactServiceDesk
		sof
		Aborted
		Author2
		backToVersion
		calculate
		Cancelled
		CanSetOnlyFullDay
		CantSelectYourself
		contact
		ContactSupport
		CouldNotDeleteInPersonal
		CouldNotDeleteInPublic
		CouldNotSetInPersonal
		CouldNotSetInPublic
		CurrentDayinRange
		DataBaseNotFound
		DateNotInRange
		DateTodeleteIncludeCurrent
		DirCIManager
		DownloadAborted
		DownloadErrorOccured
		DownloadFileNotExist
		Downloading
		DownloadServerError
		Downloadspeed
		DownloadSuccesfull
		Editor3
		ErrorDeleteTemplate
		ErrorInfo
		ErrorInitZip
		File
		File0NotFound
		FileNotFound
		Filesize
		FolderEditorNotFound
		ForwardIsAlreadyActive
		Forwarduserrequired
		Friday
		sFrom
		From0To1
		Info
		InfoForwardinfo
		InitServiceMailboxError
		Insert1Char
		InstallComponent
		InvalidUrl
		ItemCantbeadded
		ItemCantbeupdated
		LicenceExpired0
		LicenceVaildto
		LicenceX1
		LicenceX2
		Lizences
		Load
		LocalVersion
		Loginfailedheader
		LogonAsAdmin
		Mailbox
		Mailboxes
		MailboxWithout
		Monday
		MsgError
		MsgInformation
		MsgQuestion
		NoADConnection
		None0
		NotAZipFile
		NoTemplateSetManually
		NotFound
		OneTier
		OOFtemplateIsEmpty
		OOFtemplateNotFound
		OutOfOffice
		Path
		PIA1
		PIA2
		PIAFile
		PIAHeader
		PleaseSelectSubject
		PleaseSelectTemplate
		PleaseSelectUser
		Question
		ReadDatesInfo
		ReadForwardingInfo
		ReadMailboxes
		ReadOoFState
		ReadUserData
		RepresentativeRights
		Reviewer1
		Saturday
		SaveForwardInfo
		SaveOoFState
		Saveto
		ScheduleConfilctswithItem
		ScheduleConfilctswithExist
		NoTimeDifference
		MaximumRangeReached
		CheckConflicts
		ScheduleConfilctswithExistEndDatechanged
		SelectUserFirst
		SetStateManually
		sGroup
		sGroupAdd
		ShouldIChangeorRefresh
		Subject
		Category
		Sunday
		TestFailed
		TestSuccessfull
		TheSelectedTemplate
		thisIsVersion
		ThreeTiers
		Thuesday
		Thursday
		Today
		TwoTiers
		UpdateAfterRestart
		UsernameOrPassWrong
		VersionisUpToDate
		WaitMessageHeader
		WasNotFound
		Wednesday
		xtnGroupNode
		xtnOUNode
		xtnRootNode
		xtnUserNode
		InsertTemplateName
		CreateNewTemplate
		TemplateAlreadyExist
		TemplateAdded
		TemplateNotAdded
		TemplateUpdated
		TemplateNotUpdated
		sDeleteQuery
		deleteAskAppointment
		deleteAskAppointmentLine2
		UserNotFound
		UserNotFoundCheckMail
		UserNotFoundinContact
		ReadAppointments
		ReadUsers
		notDefinedTemplateType
		JustWithFullAccess
		UserHasNoAccess
		UserHasNoAccess1
		UserHasNoAccess2
		UserHasNoAccess3
		UserHasNoAccess4
		lblForwardTo_OL
		lblcbDeliverAndRedirect_OL
		lblcbfwdInfoOnly_OL
		lblNote_OL
		msgDeleteAppointment
		msgNoAppointmensFound
		msgNoDataFound
		lblmsgOtherMailBox
		lblmsgNoOtherMailBox
		lblmsgUserIsNothing
		lblmsgActionHeaderOM
		msgOofsettingsNothing
		msgLanguageFileNotExist
		lblMsgSelectBeforeApply
		couldNotLogonToMailbox
		msgUsernameIsEmpty
		msgForwardReqired
		msgForwardPossible
		msgSymbolForSerialAppointment
		msgSymbolForMasterAppointment
		lblMsgHelpUrl
		lblMsgDisplayAppointment
		lblMsgEditAppointment
		lblMsgCreateAppointment
		lblMsgEditRecurringAppointment
		lblMsgCreateRecurringAppointment
		sStartDateAfterEndDate
		sSwitchDateTooEarly
		sSwitchDateAfterStart
		InputRequired
		sSubject
		sMessage
		sSendFeedBack
		FeedbackWasSent
		sHTMEditor
		sHTMSource
		sUserHeader
		sGroupsToShow
		sShowForwardPanel
		sShowAppointmentPanel
		sUserIsAdmin
		sBackToMe
		sInCopy
		sDescription
		sSettings
		sLanguange
		sDesign
		sAbout
		sSignOut
		sHome
		sDashboard
		sOtherMailbox
		sDelegates
		sOptionsGoto
		sOOFTemplates
		sConfigureGroupsAndPrio
		sResult
		sSeconds
		sPrio
		sConfigurationFileNotFound
		sConfigurationFilePathNotSet
		sSystemErrorServiceMailbox
		sSearchDeputyNotPossible
		sContactServiceDesk
		sYourTimezone
		sTimezone
		sInOffice
		sOutofOffice
		sScheduled
		sFromlbl
		sTo
		sForward
		sYes
		sNo
		sDetails
		sAdd
		sAddUser
		sNew
		sNewSerie
		sEdit
		sDelete
		sNoRecordToDisplay
		sStartDate
		sfromHeader
		sEndDate
		sToHeader
		sInfo
		sForwardHeader
		sItemId
		sShowOOFMessage
		sSetOOFwithselectedAppointment
		sStep1
		sStep2
		sStep3
		sNext
		sPrevious
		sLast
		sAllDayOOF
		sAsterixInputrequired
		sNote
		sSwitchAt
		sSwitchNow
		sAsterixSubject
		sTemplate
		sTemplates
		sSelectDelegate
		sEMailsAreDeleted
		sDeliverAndRedirect
		sInfoOnlyNoForward
		sAsterix
		sDeliverToFwdAdessOnly
		sThisViewShowJustCurrentState
		sSendOutside
		sOptions
		sRecipient
		sMessageInternal
		sMessagelbl
		sUseSameMessage
		SearchTwoCharsMin
		sDefault
		sJustCalendarEntry
		sNoCalendarEntry
		sSendAll
		sSendJustKnown
		sJustPreview
		sCategory
		sUser
		sUserEdit
		sUserAdd
		sDaily
		sWeekly
		sbMonthly
		sStartDatelbl
		sOccurrences
		sMaxDate
		sEndAfter
		sEndBy
		sDay
		sRecurEvery
		sWeeksOn
		sOfEvery
		sMonth
		sEvery
		sDays
		sSaturday
		sSunday
		sMonday
		sTuesday
		sWednesday
		sThursday
		sFriday
		sCalendar
		sTasks
		sIncoming
		sContacts
		sNotes
		sJournal
		sReceiveCopiesOfMeetingMessages
		sViewPrivateItems
		sSave
		sOK
		sClose
		sCancel
		sApply
		sName
		sEMail
		sSelectUser
		sPosition
		sTelephone
		sOffice
		sDepartment
		sCompany
		sAlias
		sSelectFromGlobalAdressList
		sSearchMin2Chars
		sSearchlbl
		sMaxresults
		sSearch
		sStartSearch
		sSearchRunning
		sGALAdmin
		sDelegatesUser
		sRequiredUsername
		sPasswordRequired
		slogonlocalCred
		slogonO365cred
		sUserName
		sEmailOrUserName
		sPassword
		sLogin
		sRememberMe
		sShowEmail
	End Enum

	''' <summary>
	''' sLanguage picks the source of every text. Codes starting with "en" keep the English
	''' initializers, and codes starting with "de" get the German literals below; both tests ignore
	''' case, so "EN-gb" and "de-AT" count. Any other code is looked up in "&lt;code&gt;-base.xml"
	''' under sPath. sLanguage must not be Nothing, because ToLower is called on it before anything
	''' else.
	''' </summary>
	Sub New(ByVal sPath As String, ByVal sLanguage As String)
		' Both tests run on the lower-cased code. Anything starting with "en" or "de" never
		' reaches the file lookup, so a language file cannot replace the English or German texts.
		If Not sLanguage.ToLower.StartsWith("en") Then
			If Not sLanguage.ToLower.StartsWith("de") Then
				' Files are used only when modBase.CheckLngFiles returns True for this path, the
				' "base" set and this code. Any other result skips the whole branch and leaves the
				' English defaults in place.
				If modBase.CheckLngFiles(sPath, "base", sLanguage) = True Then
					' BaseLanguage is shared state read through modBase, not a field of this
					' instance. The file is parsed only while it is Nothing. Once it is filled,
					' every later instance reuses the same list without reading any file, whatever
					' non-English, non-German code it passes. If "fr" is loaded first, a later
					' "it" instance gets the "fr" texts.
					If modBase.BaseLanguage Is Nothing Then

						' sPath is joined without a separator, so it must already end with one.
						' With sPath "C:\site\lng\" and sLanguage "fr-FR" the file is
						' "C:\site\lng\fr-fr-base.xml". Without the trailing backslash it would
						' become "C:\site\lngfr-fr-base.xml". The code is lower-cased here, so
						' file names on disk must be lower case wherever the file system
						' distinguishes case.
						Dim sFile As String = sPath & sLanguage.ToLower & "-base.xml"

						' A SortedList keeps its keys ordered and finds them by binary search. For
						' a few hundred keys that is about 9 comparisons per lookup in the
						' assignments below.
						Dim sLngContainer As SortedList(Of String, String) = New SortedList(Of String, String)

						Dim tr As New XmlTextReader(sFile)
						' With no resolver set, the reader does not fetch DTDs or external
						' entities that the language file refers to.
						tr.XmlResolver = Nothing
						Dim sKey As String = String.Empty
						Dim sValue As String = String.Empty

						Dim reader As XmlReader = tr
						' There is no exception handling here. Malformed XML makes Read throw out
						' of the constructor before BaseLanguage is assigned, and the next
						' instance tries the file again.
						Try
						While (reader.Read())
							Select Case reader.NodeType
								' Only the element name is taken. Attributes are never visited, so
								' a text given as an attribute is not loaded. EndElement nodes are
								' ignored too, so sKey keeps the last start tag's name after that
								' element closes.
								Case XmlNodeType.Element
									Console.WriteLine("Es folgt ein Element vom Typ " & reader.Name)
									sKey = reader.Name
								' Only plain Text nodes become entries. Whitespace-only content
								' arrives as a Whitespace node and CDATA as its own node type, so
								' an element holding only spaces, an empty element or a CDATA
								' section adds nothing. The root element and the XML declaration
								' add nothing either. Predefined entities such as &amp; arrive
								' decoded in reader.Value.
								Case XmlNodeType.Text
									Console.WriteLine("Es folgt ein Text: " & reader.Value)
									sValue = reader.Value
									' Each text node is stored under the name of the element
									' opened most recently, and SortedList.Add throws
									' ArgumentException for a key that is already present. An
									' element name used twice ends the constructor with that
									' exception, and so does mixed content: in <a>x<b>y</b>z</a>,
									' "z" is stored again under "b". In either case BaseLanguage
									' is never assigned. Keys compare case-sensitively, so element
									' names must match the lookup keys below letter for letter.
									sLngContainer.Add(sKey, sValue)
								Case XmlNodeType.Comment
									Console.WriteLine("Es folgt ein Kommentar: " & reader.Value)
							End Select
						End While
						' Closing here releases the file handle before the list is published and
						' the fields are filled, also when a duplicate key ends the reading.
						Finally
						reader.Close()
						End Try
						reader = Nothing

						' The list is published only after the whole file has been read. A parse
						' that throws part way therefore never leaves a half-filled shared list
						' behind.
						BaseLanguage = sLngContainer
					End If

					' From here every field is overwritten with whatever GetLngValue returns for
					' its key, both after a fresh parse and when the cached list is reused. The
					' English initializer is not kept as a per-key fallback, so the result for a
					' key absent from the file depends on GetLngValue alone. The key string is the
					' element name the language file has to use for that text.
					FreeBusySameTime = modBase.GetLngValue(BaseLanguage, "FreeBusySameTime")
					FreeBusyCheckOK = modBase.GetLngValue(BaseLanguage, "FreeBusyCheckOK")
					FreeBusyReadState = modBase.GetLngValue(BaseLanguage, "FreeBusyReadState")
					FreeBusyError = modBase.GetLngValue(BaseLanguage, "FreeBusyError")

					Startdatepast = modBase.GetLngValue(BaseLanguage, "Startdatepast")
					EndatemustbegreaterthenStartdate = modBase.GetLngValue(BaseLanguage, "EndatemustbegreaterthenStartdate")
					Endatemaximummonthreached = modBase.GetLngValue(BaseLanguage, "Endatemaximummonthreached")
					ErrorinRecurevery = modBase.GetLngValue(BaseLanguage, "ErrorinRecurevery")
					NoWeekdayselected = modBase.GetLngValue(BaseLanguage, "NoWeekdayselected")
					EmailEmptyOrInvalid = modBase.GetLngValue(BaseLanguage, "EmailEmptyOrInvalid")
					AppointmentWithoutSeries = modBase.GetLngValue(BaseLanguage, "AppointmentWithoutSeries")
					AppointmentWithSeries = modBase.GetLngValue(BaseLanguage, "AppointmentWithSeries")
					AppointmentWithSeriesNoEdit = modBase.GetLngValue(BaseLanguage, "AppointmentWithSeriesNoEdit")
					MainSettingsNotFound = modBase.GetLngValue(BaseLanguage, "MainSettingsNotFound")
					ContactServiceDesk = modBase.GetLngValue(BaseLanguage, "ContactServiceDesk")

					sof = modBase.GetLngValue(BaseLanguage, "sof")
					Aborted = modBase.GetLngValue(BaseLanguage, "Aborted")
					Author2 = modBase.GetLngValue(BaseLanguage, "Author2")
					backToVersion = modBase.GetLngValue(BaseLanguage, "backToVersion")
					calculate = modBase.GetLngValue(BaseLanguage, "calculate")
					Cancelled = modBase.GetLngValue(BaseLanguage, "Cancelled")
					CanSetOnlyFullDay = modBase.GetLngValue(BaseLanguage, "CanSetOnlyFullDay")
					CantSelectYourself = modBase.GetLngValue(BaseLanguage, "CantSelectYourself")
					contact = modBase.GetLngValue(BaseLanguage, "contact")
					ContactSupport = modBase.GetLngValue(BaseLanguage, "ContactSupport")
					CouldNotDeleteInPersonal = modBase.GetLngValue(BaseLanguage, "CouldNotDeleteInPersonal")
					CouldNotDeleteInPublic = modBase.GetLngValue(BaseLanguage, "CouldNotDeleteInPublic")
					CouldNotSetInPersonal = modBase.GetLngValue(BaseLanguage, "CouldNotSetInPersonal")
					CouldNotSetInPublic = modBase.GetLngValue(BaseLanguage, "CouldNotSetInPublic")
					CurrentDayinRange = modBase.GetLngValue(BaseLanguage, "CurrentDayinRange")
					DataBaseNotFound = modBase.GetLngValue(BaseLanguage, "DataBaseNotFound")
					DateNotInRange = modBase.GetLngValue(BaseLanguage, "DateNotInRange")
					DateTodeleteIncludeCurrent = modBase.GetLngValue(BaseLanguage, "DateTodeleteIncludeCurrent")
					DirCIManager = modBase.GetLngValue(BaseLanguage, "DirCIManager")
					DownloadAborted = modBase.GetLngValue(BaseLanguage, "DownloadAborted")
					DownloadErrorOccured = modBase.GetLngValue(BaseLanguage, "DownloadErrorOccured")
					DownloadFileNotExist = modBase.GetLngValue(BaseLanguage, "DownloadFileNotExist")
					Downloading = modBase.GetLngValue(BaseLanguage, "Downloading")
					DownloadServerError = modBase.GetLngValue(BaseLanguage, "DownloadServerError")
					Downloadspeed = modBase.GetLngValue(BaseLanguage, "Downloadspeed")
					DownloadSuccesfull = modBase.GetLngValue(BaseLanguage, "DownloadSuccesfull")
					Editor3 = modBase.GetLngValue(BaseLanguage, "Editor3")
					ErrorDeleteTemplate = modBase.GetLngValue(BaseLanguage, "ErrorDeleteTemplate")
					ErrorInfo = modBase.GetLngValue(BaseLanguage, "ErrorInfo")
					ErrorInitZip = modBase.GetLngValue(BaseLanguage, "ErrorInitZip")
					File = modBase.GetLngValue(BaseLanguage, "File")
					File0NotFound = modBase.GetLngValue(BaseLanguage, "File0NotFound")
					FileNotFound = modBase.GetLngValue(BaseLanguage, "FileNotFound")
					Filesize = modBase.GetLngValue(BaseLanguage, "Filesize")
					FolderEditorNotFound = modBase.GetLngValue(BaseLanguage, "FolderEditorNotFound")
					ForwardIsAlreadyActive = modBase.GetLngValue(BaseLanguage, "ForwardIsAlreadyActive")
					Forwarduserrequired = modBase.GetLngValue(BaseLanguage, "Forwarduserrequired")
					Friday = modBase.GetLngValue(BaseLanguage, "Friday")
					sFrom = modBase.GetLngValue(BaseLanguage, "sFrom")
					From0To1 = modBase.GetLngValue(BaseLanguage, "From0To1")
					Info = modBase.GetLngValue(BaseLanguage, "Info")
					InfoForwardinfo = modBase.GetLngValue(BaseLanguage, "InfoForwardinfo")
					InitServiceMailboxError = modBase.GetLngValue(BaseLanguage, "InitServiceMailboxError")
					Insert1Char = modBase.GetLngValue(BaseLanguage, "Insert1Char")
					InstallComponent = modBase.GetLngValue(BaseLanguage, "InstallComponent")
					InvalidUrl = modBase.GetLngValue(BaseLanguage, "InvalidUrl")
					ItemCantbeadded = modBase.GetLngValue(BaseLanguage, "ItemCantbeadded")
					ItemCantbeupdated = modBase.GetLngValue(BaseLanguage, "ItemCantbeupdated")
					LicenceExpired0 = modBase.GetLngValue(BaseLanguage, "LicenceExpired0")
					LicenceVaildto = modBase.GetLngValue(BaseLanguage, "LicenceVaildto")
					LicenceX1 = modBase.GetLngValue(BaseLanguage, "LicenceX1")
					LicenceX2 = modBase.GetLngValue(BaseLanguage, "LicenceX2")
					Lizences = modBase.GetLngValue(BaseLanguage, "Lizences")
					Load = modBase.GetLngValue(BaseLanguage, "Load")
					LocalVersion = modBase.GetLngValue(BaseLanguage, "LocalVersion")
					Loginfailedheader = modBase.GetLngValue(BaseLanguage, "Loginfailedheader")
					LogonAsAdmin = modBase.GetLngValue(BaseLanguage, "LogonAsAdmin")
					Mailbox = modBase.GetLngValue(BaseLanguage, "Mailbox")
					Mailboxes = modBase.GetLngValue(BaseLanguage, "Mailboxes")
					MailboxWithout = modBase.GetLngValue(BaseLanguage, "MailboxWithout")
					Monday = modBase.GetLngValue(BaseLanguage, "Monday")
					MsgError = modBase.GetLngValue(BaseLanguage, "MsgError")
					MsgInformation = modBase.GetLngValue(BaseLanguage, "MsgInformation")
					MsgQuestion = modBase.GetLngValue(BaseLanguage, "MsgQuestion")
					NoADConnection = modBase.GetLngValue(BaseLanguage, "NoADConnection")
					None0 = modBase.GetLngValue(BaseLanguage, "None0")
					NotAZipFile = modBase.GetLngValue(BaseLanguage, "NotAZipFile")
					NoTemplateSetManually = modBase.GetLngValue(BaseLanguage, "NoTemplateSetManually")
					NotFound = modBase.GetLngValue(BaseLanguage, "NotFound")
					OneTier = modBase.GetLngValue(BaseLanguage, "OneTier")
					OOFtemplateIsEmpty = modBase.GetLngValue(BaseLanguage, "OOFtemplateIsEmpty")
					OOFtemplateNotFound = modBase.GetLngValue(BaseLanguage, "OOFtemplateNotFound")
					OutOfOffice = modBase.GetLngValue(BaseLanguage, "OutOfOffice")
					Path = modBase.GetLngValue(BaseLanguage, "Path")
					PIA1 = modBase.GetLngValue(BaseLanguage, "PIA1")
					PIA2 = modBase.GetLngValue(BaseLanguage, "PIA2")
					PIAFile = modBase.GetLngValue(BaseLanguage, "PIAFile")
					PIAHeader = modBase.GetLngValue(BaseLanguage, "PIAHeader")
					PleaseSelectSubject = modBase.GetLngValue(BaseLanguage, "PleaseSelectSubject")
					PleaseSelectTemplate = modBase.GetLngValue(BaseLanguage, "PleaseSelectTemplate")
					PleaseSelectUser = modBase.GetLngValue(BaseLanguage, "PleaseSelectUser")
					Question = modBase.GetLngValue(BaseLanguage, "Question")
					ReadDatesInfo = modBase.GetLngValue(BaseLanguage, "ReadDatesInfo")
					ReadForwardingInfo = modBase.GetLngValue(BaseLanguage, "ReadForwardingInfo")
					ReadMailboxes = modBase.GetLngValue(BaseLanguage, "ReadMailboxes")
					ReadOoFState = modBase.GetLngValue(BaseLanguage, "ReadOoFState")
					ReadUserData = modBase.GetLngValue(BaseLanguage, "ReadUserData")
					RepresentativeRights = modBase.GetLngValue(BaseLanguage, "RepresentativeRights")
					Reviewer1 = modBase.GetLngValue(BaseLanguage, "Reviewer1")
					Saturday = modBase.GetLngValue(BaseLanguage, "Saturday")
					SaveForwardInfo = modBase.GetLngValue(BaseLanguage, "SaveForwardInfo")
					SaveOoFState = modBase.GetLngValue(BaseLanguage, "SaveOoFState")
					Saveto = modBase.GetLngValue(BaseLanguage, "Saveto")
					ScheduleConfilctswithItem = modBase.GetLngValue(BaseLanguage, "ScheduleConfilctswithItem")
					ScheduleConfilctswithExist = modBase.GetLngValue(BaseLanguage, "ScheduleConfilctswithExist")
					NoTimeDifference = modBase.GetLngValue(BaseLanguage, "NoTimeDifference")
					MaximumRangeReached = modBase.GetLngValue(BaseLanguage, "MaximumRangeReached")
					CheckConflicts = modBase.GetLngValue(BaseLanguage, "CheckConflicts")
					ScheduleConfilctswithExistEndDatechanged = modBase.GetLngValue(BaseLanguage, "ScheduleConfilctswithExistEndDatechanged")
					SelectUserFirst = modBase.GetLngValue(BaseLanguage, "SelectUserFirst")
					SetStateManually = modBase.GetLngValue(BaseLanguage, "SetStateManually")
					sGroup = modBase.GetLngValue(BaseLanguage, "sGroup")
					sGroupAdd = modBase.GetLngValue(BaseLanguage, "sGroupAdd")
					ShouldIChangeorRefresh = modBase.GetLngValue(BaseLanguage, "ShouldIChangeorRefresh")
					Subject = modBase.GetLngValue(BaseLanguage, "Subject")
					Category = modBase.GetLngValue(BaseLanguage, "Category")
					Sunday = modBase.GetLngValue(BaseLanguage, "Sunday")
					TestFailed = modBase.GetLngValue(BaseLanguage, "TestFailed")
					TestSuccessfull = modBase.GetLngValue(BaseLanguage, "TestSuccessfull")
					TheSelectedTemplate = modBase.GetLngValue(BaseLanguage, "TheSelectedTemplate")
					thisIsVersion = modBase.GetLngValue(BaseLanguage, "thisIsVersion")
					ThreeTiers = modBase.GetLngValue(BaseLanguage, "ThreeTiers")
					Thuesday = modBase.GetLngValue(BaseLanguage, "Thuesday")
					Thursday = modBase.GetLngValue(BaseLanguage, "Thursday")
					Today = modBase.GetLngValue(BaseLanguage, "Today")
					TwoTiers = modBase.GetLngValue(BaseLanguage, "TwoTiers")
					UpdateAfterRestart = modBase.GetLngValue(BaseLanguage, "UpdateAfterRestart")
					UsernameOrPassWrong = modBase.GetLngValue(BaseLanguage, "UsernameOrPassWrong")
					VersionisUpToDate = modBase.GetLngValue(BaseLanguage, "VersionisUpToDate")
					WaitMessageHeader = modBase.GetLngValue(BaseLanguage, "WaitMessageHeader")
					WasNotFound = modBase.GetLngValue(BaseLanguage, "WasNotFound")
					Wednesday = modBase.GetLngValue(BaseLanguage, "Wednesday")

					xtnGroupNode = modBase.GetLngValue(BaseLanguage, "xtnGroupNode")
					xtnOUNode = modBase.GetLngValue(BaseLanguage, "xtnOUNode")
					xtnRootNode = modBase.GetLngValue(BaseLanguage, "xtnRootNode")
					xtnUserNode = modBase.GetLngValue(BaseLanguage, "xtnUserNode")

					InsertTemplateName = modBase.GetLngValue(BaseLanguage, "InsertTemplateName")
					CreateNewTemplate = modBase.GetLngValue(BaseLanguage, "CreateNewTemplate")
					TemplateAlreadyExist = modBase.GetLngValue(BaseLanguage, "TemplateAlreadyExist")
					TemplateAdded = modBase.GetLngValue(BaseLanguage, "TemplateAdded")
					TemplateNotAdded = modBase.GetLngValue(BaseLanguage, "TemplateNotAdded")
					TemplateUpdated = modBase.GetLngValue(BaseLanguage, "TemplateUpdated")
					TemplateNotUpdated = modBase.GetLngValue(BaseLanguage, "TemplateNotUpdated")
					sDeleteQuery = modBase.GetLngValue(BaseLanguage, "sDeleteQuery")
					deleteAskAppointment = modBase.GetLngValue(BaseLanguage, "deleteAskAppointment")
					deleteAskAppointmentLine2 = modBase.GetLngValue(BaseLanguage, "deleteAskAppointmentLine2")
					UserNotFound = modBase.GetLngValue(BaseLanguage, "UserNotFound")
					UserAlreadyExists = modBase.GetLngValue(BaseLanguage, "UserAlreadyExists")
					UserNotFoundCheckMail = modBase.GetLngValue(BaseLanguage, "UserNotFoundCheckMail")
					UserNotFoundinContact = modBase.GetLngValue(BaseLanguage, "UserNotFoundinContact")
					ReadAppointments = modBase.GetLngValue(BaseLanguage, "ReadAppointments")
					ReadUsers = modBase.GetLngValue(BaseLanguage, "ReadUsers")
					notDefinedTemplateType = modBase.GetLngValue(BaseLanguage, "notDefinedTemplateType")
					JustWithFullAccess = modBase.GetLngValue(BaseLanguage, "JustWithFullAccess")
					UserHasNoAccess = modBase.GetLngValue(BaseLanguage, "UserHasNoAccess")
					UserHasNoAccess1 = modBase.GetLngValue(BaseLanguage, "UserHasNoAccess1")
					UserHasNoAccess2 = modBase.GetLngValue(BaseLanguage, "UserHasNoAccess2")
					UserHasNoAccess3 = modBase.GetLngValue(BaseLanguage, "UserHasNoAccess3")
					UserHasNoAccess4 = modBase.GetLngValue(BaseLanguage, "UserHasNoAccess4")
					lblForwardTo_OL = modBase.GetLngValue(BaseLanguage, "lblForwardTo_OL")
					lblcbDeliverAndRedirect_OL = modBase.GetLngValue(BaseLanguage, "lblcbDeliverAndRedirect_OL")
					lblcbfwdInfoOnly_OL = modBase.GetLngValue(BaseLanguage, "lblcbfwdInfoOnly_OL")
					lblNote_OL = modBase.GetLngValue(BaseLanguage, "lblNote_OL")
					msgDeleteAppointment = modBase.GetLngValue(BaseLanguage, "msgDeleteAppointment")
					msgNoAppointmensFound = modBase.GetLngValue(BaseLanguage, "msgNoAppointmensFound")
					msgNoDataFound = modBase.GetLngValue(BaseLanguage, "msgNoDataFound")
					lblmsgOtherMailBox = modBase.GetLngValue(BaseLanguage, "lblmsgOtherMailBox")
					lblmsgNoOtherMailBox = modBase.GetLngValue(BaseLanguage, "lblmsgNoOtherMailBox")
					lblmsgUserIsNothing = modBase.GetLngValue(BaseLanguage, "lblmsgUserIsNothing")
					lblmsgActionHeaderOM = modBase.GetLngValue(BaseLanguage, "lblmsgActionHeaderOM")
					msgOofsettingsNothing = modBase.GetLngValue(BaseLanguage, "msgOofsettingsNothing")
					msgLanguageFileNotExist = modBase.GetLngValue(BaseLanguage, "msgLanguageFileNotExist")
					lblMsgSelectBeforeApply = modBase.GetLngValue(BaseLanguage, "lblMsgSelectBeforeApply")
					couldNotLogonToMailbox = modBase.GetLngValue(BaseLanguage, "couldNotLogonToMailbox")
					msgUsernameIsEmpty = modBase.GetLngValue(BaseLanguage, "msgUsernameIsEmpty")
					msgForwardReqired = modBase.GetLngValue(BaseLanguage, "msgForwardReqired")
					msgForwardPossible = modBase.GetLngValue(BaseLanguage, "msgForwardPossible")
					msgSymbolForSerialAppointment = modBase.GetLngValue(BaseLanguage, "msgSymbolForSerialAppointment")
					msgSymbolForMasterAppointment = modBase.GetLngValue(BaseLanguage, "msgSymbolForMasterAppointment")
					lblMsgHelpUrl = modBase.GetLngValue(BaseLanguage, "lblMsgHelpUrl")
					lblMsgDisplayAppointment = modBase.GetLngValue(BaseLanguage, "lblMsgDisplayAppointment")
					lblMsgEditAppointment = modBase.GetLngValue(BaseLanguage, "lblMsgEditAppointment")
					lblMsgCreateAppointment = modBase.GetLngValue(BaseLanguage, "lblMsgCreateAppointment")
					lblMsgEditRecurringAppointment = modBase.GetLngValue(BaseLanguage, "lblMsgEditRecurringAppointment")
					lblMsgCreateRecurringAppointment = modBase.GetLngValue(BaseLanguage, "lblMsgCreateRecurringAppointment")
					sStartDateAfterEndDate = modBase.GetLngValue(BaseLanguage, "sStartDateAfterEndDate")
					sSwitchDateTooEarly = modBase.GetLngValue(BaseLanguage, "sSwitchDateTooEarly")
					sSwitchDateAfterStart = modBase.GetLngValue(BaseLanguage, "sSwitchDateAfterStart")
					InputRequired = modBase.GetLngValue(BaseLanguage, "InputRequired")
					sSubject = modBase.GetLngValue(BaseLanguage, "sSubject")
					sMessage = modBase.GetLngValue(BaseLanguage, "sMessage")
					sSendFeedBack = modBase.GetLngValue(BaseLanguage, "sSendFeedBack")
					FeedbackWasSent = modBase.GetLngValue(BaseLanguage, "FeedbackWasSent")
					sHTMEditor = modBase.GetLngValue(BaseLanguage, "sHTMEditor")
					sHTMSource = modBase.GetLngValue(BaseLanguage, "sHTMSource")
					sUserHeader = modBase.GetLngValue(BaseLanguage, "sUserHeader")
					sGroupsToShow = modBase.GetLngValue(BaseLanguage, "sGroupsToShow")
					sShowForwardPanel = modBase.GetLngValue(BaseLanguage, "sShowForwardPanel")
					sShowAppointmentPanel = modBase.GetLngValue(BaseLanguage, "sShowAppointmentPanel")
					sUserIsAdmin = modBase.GetLngValue(BaseLanguage, "sUserIsAdmin")
					sBackToMe = modBase.GetLngValue(BaseLanguage, "sBackToMe")
					sInCopy = modBase.GetLngValue(BaseLanguage, "sInCopy")
					sOOFTemplates = modBase.GetLngValue(BaseLanguage, "sOOFTemplates")
					sDescription = modBase.GetLngValue(BaseLanguage, "sDescription")
					sSettings = modBase.GetLngValue(BaseLanguage, "sSettings")
					sLanguange = modBase.GetLngValue(BaseLanguage, "sLanguange")
					sDesign = modBase.GetLngValue(BaseLanguage, "sDesign")
					sAbout = modBase.GetLngValue(BaseLanguage, "sAbout")
					sSignOut = modBase.GetLngValue(BaseLanguage, "sSignOut")
					sHome = modBase.GetLngValue(BaseLanguage, "sHome")
					sDashboard = modBase.GetLngValue(BaseLanguage, "sDashboard")
					sOtherMailbox = modBase.GetLngValue(BaseLanguage, "")
					sDelegates = modBase.GetLngValue(BaseLanguage, "sDelegates")
					sOptionsGoto = modBase.GetLngValue(BaseLanguage, "sOptionsGoto")
					sConfigureGroupsAndPrio = modBase.GetLngValue(BaseLanguage, "sConfigureGroupsAndPrio")
					sResult = modBase.GetLngValue(BaseLanguage, "sResult")
					sSeconds = modBase.GetLngValue(BaseLanguage, "sSeconds")
					sPrio = modBase.GetLngValue(BaseLanguage, "sPrio")
					sConfigurationFileNotFound = modBase.GetLngValue(BaseLanguage, "sConfigurationFileNotFound")
					sConfigurationFilePathNotSet = modBase.GetLngValue(BaseLanguage, "sConfigurationFilePathNotSet")
					sSystemErrorServiceMailbox = modBase.GetLngValue(BaseLanguage, "sSystemErrorServiceMailbox")
					sSearchDeputyNotPossible = modBase.GetLngValue(BaseLanguage, "sSearchDeputyNotPossible")
					sContactServiceDesk = modBase.GetLngValue(BaseLanguage, "sContactServiceDesk")
					sYourTimezone = modBase.GetLngValue(BaseLanguage, "sYourTimezone")
					sTimezone = modBase.GetLngValue(BaseLanguage, "sTimezone")
					sInOffice = modBase.GetLngValue(BaseLanguage, "sInOffice")
					sOutofOffice = modBase.GetLngValue(BaseLanguage, "sOutofOffice")
					sScheduled = modBase.GetLngValue(BaseLanguage, "sScheduled")
					sFromlbl = modBase.GetLngValue(BaseLanguage, "sFromlbl")
					sTo = modBase.GetLngValue(BaseLanguage, "sTo")
					sForward = modBase.GetLngValue(BaseLanguage, "sForward")
					sYes = modBase.GetLngValue(BaseLanguage, "sYes")
					sNo = modBase.GetLngValue(BaseLanguage, "sNo")
					sDetails = modBase.GetLngValue(BaseLanguage, "sDetails")
					sAdd = modBase.GetLngValue(BaseLanguage, "sAdd")
					sNew = modBase.GetLngValue(BaseLanguage, "sNew")
					sNewSerie = modBase.GetLngValue(BaseLanguage, "sNewSerie")
					sEdit = modBase.GetLngValue(BaseLanguage, "sEdit")
					sDelete = modBase.GetLngValue(BaseLanguage, "sDelete")
					sNoRecordToDisplay = modBase.GetLngValue(BaseLanguage, "sNoRecordToDisplay")
					sStartDate = modBase.GetLngValue(BaseLanguage, "sStartDate")
					sfromHeader = modBase.GetLngValue(BaseLanguage, "sfromHeader")
					sEndDate = modBase.GetLngValue(BaseLanguage, "sEndDate")
					sToHeader = modBase.GetLngValue(BaseLanguage, "sToHeader")
					sInfo = modBase.GetLngValue(BaseLanguage, "sInfo")
					sForwardHeader = modBase.GetLngValue(BaseLanguage, "sForwardHeader")
					sItemId = modBase.GetLngValue(BaseLanguage, "sItemId")
					sShowOOFMessage = modBase.GetLngValue(BaseLanguage, "sShowOOFMessage")
					sSetOOFwithselectedAppointment = modBase.GetLngValue(BaseLanguage, "sSetOOFwithselectedAppointment")
					sStep1 = modBase.GetLngValue(BaseLanguage, "sStep1")
					sStep2 = modBase.GetLngValue(BaseLanguage, "sStep2")
					sStep3 = modBase.GetLngValue(BaseLanguage, "sStep3")
					sNext = modBase.GetLngValue(BaseLanguage, "sNext")
					sPrevious = modBase.GetLngValue(BaseLanguage, "sPrevious")
					sLast = modBase.GetLngValue(BaseLanguage, "sLast")
					sAllDayOOF = modBase.GetLngValue(BaseLanguage, "sAllDayOOF")
					sAsterixInputrequired = modBase.GetLngValue(BaseLanguage, "sAsterixInputrequired")
					sNote = modBase.GetLngValue(BaseLanguage, "sNote")
					sSwitchAt = modBase.GetLngValue(BaseLanguage, "sSwitchAt")
					sSwitchNow = modBase.GetLngValue(BaseLanguage, "sSwitchNow")
					sAsterixSubject = modBase.GetLngValue(BaseLanguage, "sAsterixSubject")
					sTemplate = modBase.GetLngValue(BaseLanguage, "sTemplate")
					sTemplates = modBase.GetLngValue(BaseLanguage, "sTemplates")
					sSelectDelegate = modBase.GetLngValue(BaseLanguage, "sSelectDelegate")
					sEMailsAreDeleted = modBase.GetLngValue(BaseLanguage, "sEMailsAreDeleted")
					sDeliverAndRedirect = modBase.GetLngValue(BaseLanguage, "sDeliverAndRedirect")
					sInfoOnlyNoForward = modBase.GetLngValue(BaseLanguage, "sInfoOnlyNoForward")
					sAsterix = modBase.GetLngValue(BaseLanguage, "sAsterix")
					sDeliverToFwdAdessOnly = modBase.GetLngValue(BaseLanguage, "sDeliverToFwdAdessOnly")
					sThisViewShowJustCurrentState = modBase.GetLngValue(BaseLanguage, "sThisViewShowJustCurrentState")
					sSendOutside = modBase.GetLngValue(BaseLanguage, "sSendOutside")
					sOptions = modBase.GetLngValue(BaseLanguage, "sOptions")
					sRecipient = modBase.GetLngValue(BaseLanguage, "sRecipient")
					sMessageInternal = modBase.GetLngValue(BaseLanguage, "sMessageInternal")
					sMessagelbl = modBase.GetLngValue(BaseLanguage, "sMessagelbl")
					sUseSameMessage = modBase.GetLngValue(BaseLanguage, "sUseSameMessage")
					SearchTwoCharsMin = modBase.GetLngValue(BaseLanguage, "SearchTwoCharsMin")
					sDefault = modBase.GetLngValue(BaseLanguage, "sDefault")
					sJustCalendarEntry = modBase.GetLngValue(BaseLanguage, "sJustCalendarEntry")
					sNoCalendarEntry = modBase.GetLngValue(BaseLanguage, "sNoCalendarEntry")
					sSendAll = modBase.GetLngValue(BaseLanguage, "sSendAll")
					sSendJustKnown = modBase.GetLngValue(BaseLanguage, "sSendJustKnown")
					sJustPreview = modBase.GetLngValue(BaseLanguage, "sJustPreview")
					sCategory = modBase.GetLngValue(BaseLanguage, "sCategory")
					sUser = modBase.GetLngValue(BaseLanguage, "sUser")
					sUserEdit = modBase.GetLngValue(BaseLanguage, "sUserEdit")
					sUserAdd = modBase.GetLngValue(BaseLanguage, "sUserAdd")
					sGroupAdd = modBase.GetLngValue(BaseLanguage, "sGroupAdd")
					sDaily = modBase.GetLngValue(BaseLanguage, "sDaily")
					sWeekly = modBase.GetLngValue(BaseLanguage, "sWeekly")
					sbMonthly = modBase.GetLngValue(BaseLanguage, "sbMonthly")
					sStartDatelbl = modBase.GetLngValue(BaseLanguage, "sStartDatelbl")
					sOccurrences = modBase.GetLngValue(BaseLanguage, "sOccurrences")
					sMaxDate = modBase.GetLngValue(BaseLanguage, "sMaxDate")
					sEndAfter = modBase.GetLngValue(BaseLanguage, "sEndAfter")
					sEndBy = modBase.GetLngValue(BaseLanguage, "sEndBy")
					sDay = modBase.GetLngValue(BaseLanguage, "sDay")
					sRecurEvery = modBase.GetLngValue(BaseLanguage, "sRecurEvery")
					sWeeksOn = modBase.GetLngValue(BaseLanguage, "sWeeksOn")
					sOfEvery = modBase.GetLngValue(BaseLanguage, "sOfEvery")
					sMonth = modBase.GetLngValue(BaseLanguage, "sMonth")
					sEvery = modBase.GetLngValue(BaseLanguage, "sEvery")
					sDays = modBase.GetLngValue(BaseLanguage, "sDays")
					sSaturday = modBase.GetLngValue(BaseLanguage, "sSaturday")
					sSunday = modBase.GetLngValue(BaseLanguage, "sSunday")
					sMonday = modBase.GetLngValue(BaseLanguage, "sMonday")
					sTuesday = modBase.GetLngValue(BaseLanguage, "sTuesday")
					sWednesday = modBase.GetLngValue(BaseLanguage, "sWednesday")
					sThursday = modBase.GetLngValue(BaseLanguage, "sThursday")
					sFriday = modBase.GetLngValue(BaseLanguage, "sFriday")
					sCalendar = modBase.GetLngValue(BaseLanguage, "sCalendar")
					sTasks = modBase.GetLngValue(BaseLanguage, "sTasks")
					sIncoming = modBase.GetLngValue(BaseLanguage, "sIncoming")
					sContacts = modBase.GetLngValue(BaseLanguage, "sContacts")
					sNotes = modBase.GetLngValue(BaseLanguage, "sNotes")
					sJournal = modBase.GetLngValue(BaseLanguage, "sJournal")
					sReceiveCopiesOfMeetingMessages = modBase.GetLngValue(BaseLanguage, "sReceiveCopiesOfMeetingMessages")
					sViewPrivateItems = modBase.GetLngValue(BaseLanguage, "sViewPrivateItems")
					sSave = modBase.GetLngValue(BaseLanguage, "sSave")
					sOK = modBase.GetLngValue(BaseLanguage, "sOK")
					sClose = modBase.GetLngValue(BaseLanguage, "sClose")
					sCancel = modBase.GetLngValue(BaseLanguage, "sCancel")
					sApply = modBase.GetLngValue(BaseLanguage, "sApply")
					sName = modBase.GetLngValue(BaseLanguage, "sName")
					sEMail = modBase.GetLngValue(BaseLanguage, "sEMail")
					sSelectUser = modBase.GetLngValue(BaseLanguage, "sSelectUser")
					sPosition = modBase.GetLngValue(BaseLanguage, "sPosition")
					sTelephone = modBase.GetLngValue(BaseLanguage, "sTelephone")
					sOffice = modBase.GetLngValue(BaseLanguage, "sOffice")
					sDepartment = modBase.GetLngValue(BaseLanguage, "sDepartment")
					sCompany = modBase.GetLngValue(BaseLanguage, "sCompany")
					sAlias = modBase.GetLngValue(BaseLanguage, "sAlias")
					sSelectFromGlobalAdressList = modBase.GetLngValue(BaseLanguage, "sSelectFromGlobalAdressList")
					sSearchMin2Chars = modBase.GetLngValue(BaseLanguage, "sSearchMin2Chars")
					sSearchEmpty = modBase.GetLngValue(BaseLanguage, "sSearchEmpty")
					sGroupAlreadyExists = modBase.GetLngValue(BaseLanguage, "sGroupAlreadyExists")
					sInvalidSearchInput = modBase.GetLngValue(BaseLanguage, "sInvalidSearchInput")
					sGrpSearchEmpty = modBase.GetLngValue(BaseLanguage, "sGrpSearchEmpty")
					sSearchlbl = modBase.GetLngValue(BaseLanguage, "sSearchlbl")
					sMaxresults = modBase.GetLngValue(BaseLanguage, "sMaxresults")
					sSearch = modBase.GetLngValue(BaseLanguage, "sSearch")
					sStartSearch = modBase.GetLngValue(BaseLanguage, "sStartSearch")
					sSearchRunning = modBase.GetLngValue(BaseLanguage, "sSearchRunning")
					sGALAdmin = modBase.GetLngValue(BaseLanguage, "sGALAdmin")
					sDelegatesUser = modBase.GetLngValue(BaseLanguage, "sDelegatesUser")
					sRequiredUsername = modBase.GetLngValue(BaseLanguage, "sRequiredUsername")
					sPasswordRequired = modBase.GetLngValue(BaseLanguage, "sPasswordRequired")
					slogonlocalCred = modBase.GetLngValue(BaseLanguage, "slogonlocalCred")
					slogonO365cred = modBase.GetLngValue(BaseLanguage, "slogonO365cred")
					sUserName = modBase.GetLngValue(BaseLanguage, "sUserName")
					sEmailOrUserName = modBase.GetLngValue(BaseLanguage, "sEmailOrUserName")
					sPassword = modBase.GetLngValue(BaseLanguage, "sPassword")
					sLogin = modBase.GetLngValue(BaseLanguage, "sLogin")
					sRememberMe = modBase.GetLngValue(BaseLanguage, "sRememberMe")
					sShowEmail = modBase.GetLngValue(BaseLanguage, "sShowEmail")

					' Leaves the constructor with the file texts in place. The block below only
					' serves codes starting with "en" or "de", so it would add nothing for this
					' language anyway.
					Exit Sub
				End If
			End If
		End If

		' Reached for codes starting with "en" or "de". It is also reached for any other code
		' whose file check at the top did not return True. That last case matches neither branch,
		' so every text keeps its English initializer.
		If sLanguage.ToLower.StartsWith("en") Then
			' We are done.
		ElseIf sLanguage.ToLower.StartsWith("de") Then
			' Each assignment in this branch replaces the English initializer of one field. A
			' field not assigned here would show its English text to German users, so a new text
			' needs a line in this block as well.
			InputRequired = "Eingabe erforderlich"
			sSubject = "Betreff"
			sMessage = "Nachricht"
			sSendFeedBack = "Feedback senden"
			FeedbackWasSent = "Feedback wurde gesendet"

			FreeBusySameTime = "Die ausgewählte Vertretung hat im gleichen Abwesenheitszeitraum mindestens 1 Termin mit Abwesenheit."
			FreeBusyCheckOK = "Frei/Gebucht überprüft. Keine Konflikte."
			FreeBusyReadState = "Lese Frei/Gebucht der ausgewählten Vertretung..."
			FreeBusyError = "Kann Frei/Gebucht Status der ausgewählten Vertretung nicht lesen."

			Startdatepast = "Das Startdatum liegt in der Vergangenheit."
			EndatemustbegreaterthenStartdate = "Enddatum muss größer als das Startdatum sein."
			Endatemaximummonthreached = "Enddatum maximum +11 Monate erreicht"
			ErrorinRecurevery = "Fehler in Interval."
			NoWeekdayselected = "Kein Wochentag ausgewählt."
			EmailEmptyOrInvalid = "Ungültige E-Mail Adresse"
			AppointmentWithoutSeries = "Dieser Termin ist kein Serientermin"
			AppointmentWithSeries = "Dieser Termin ist ein Serientermin."
			AppointmentWithSeriesNoEdit = "Dieser Termin ist ein Serientermin. Bearbeiten nicht möglich."
			MainSettingsNotFound = "Basis Einstellungen nicht gefunden. Bitte kontaktieren Sie Ihren zuständigen IT Service Desk."
			ContactServiceDesk = "Bitte kontaktieren Sie Ihren zuständigen IT Service Desk."

			sof = "von"
			Aborted = "Abgebrochen" 'D: Abgebrochen
			Author2 = "Stufe 2 (Elemente lesen und erstellen)" 'D: Bearbeiter (Elemente lesen und erstellen)
			backToVersion = "Wechseln Sie zurück auf die vorherige Version bzw. verlängern Sie Ihren Support, um diese Version einsetzen zu können." 'D: Wechseln Sie zurück auf die vorherige Version bzw. verlängern Sie Ihren Support, um diese Version einsetzen zu können.
			calculate = "berechne..." '"berechne....."
			Cancelled = "Abbruch" 'D: Abbruch
			CanSetOnlyFullDay = "Es können nur ganztägige Termine als Abwesend gesetzt werden"
			CantSelectYourself = "Sie können sich nicht selbst für eine Weiterleitung auswählen." 'D: Sie können sich nicht selbst für eine Weiterleitung auswählen.
			contact = "Unsere Kontaktdaten finden Sie im Internet unter www.vendor-support.example"
			ContactSupport = "Setzen Sie sich ggf mit unserem Support in Verbindung."
			CouldNotDeleteInPersonal = "Termin konnte nicht im persönlichen Ordner gelöscht werden." 'D: Termin konnte nicht im persönlichen Ordner gelöscht werden.
			CouldNotDeleteInPublic = "Termin konnte nicht im öffentlichen Ordner gelöscht werden." 'D: Termin konnte nicht im öffentlichen Ordner gelöscht werden.
			CouldNotSetInPersonal = "Termin konnte nicht im persönlichen Ordner gesetzt werden"
			CouldNotSetInPublic = "Termin konnte nicht im öffentlichen Ordner gesetzt werden"
			CurrentDayinRange = "Der Termin enthält den heutigen Tag bzw. eine Anforderung diesen bereits jetzt Umzustellen." 'D: Der Termin enthält den heutigen Tag bzw. eine Anforderung diesen bereits jetzt umzustellen.
			DataBaseNotFound = "Datenbank wurde nicht gefunden!" 'D: Datenbank wurde nicht gefunden!
			DateNotInRange = "Der zu aktualisierende Termin enthält den heutigen Tag nicht. Soll der Status auf Anwesend gesetzt werden?" 'D: Der zu aktualisierende Termin enthält den heutigen Tag nicht. Soll der Status auf Anwesend gesetzt werden?
			DateTodeleteIncludeCurrent = "Der zu löschende Termin enthält den heutigen Tag. Soll der Status auf Anwesend gesetzt werden?" 'D: Der zu löschende Termin enthält den heutigen Tag.Soll der Status auf Anwesend gesetzt werden?
			DirCIManager = "' im Verzeichnis galveno-manager!" 'D: ' im Verzeichnis galveno-manager!
			DownloadAborted = "Download abgebrochen" 'D: Download abgebrochen
			DownloadErrorOccured = "Es ist ein Fehler aufgetreten. Mögliche Ursachen:" 'D: Es ist ein Fehler aufgetreten. Mögliche Ursachen:
			DownloadFileNotExist = "1) Datei existiert nicht. (Prüfen Sie ob es ein Versionsupdate gibt!)"  'D: Datei existiert nicht. (Prüfen Sie ob es ein Versionsupdate gibt!)
			Downloading = "Download" 'D: Download
			DownloadServerError = "2) Remote-Server Fehler" 'D: Remote-Server Fehler
			Downloadspeed = "Download - Geschwindigkeit" 'D: Download - Geschwindigkeit
			DownloadSuccesfull = "Download erfolgreich" 'D: Download erfolgreich
			Editor3 = "Stufe 3 (Elemente lesen, erstellen und ändern)" 'D: Stufe 3 (Elemente lesen, erstellen und ändern)
			ErrorDeleteTemplate = "Die Vorlage konnte nicht gelöscht werden."
			ErrorInfo = "Fehler" 'D: Fehler
			ErrorInitZip = "Init des ZIP-Modul fehlgeschlagen!" 'D: Init des ZIP-Modul fehlgeschlagen!
			File = "Datei" 'D: Datei
			File0NotFound = "Die Datei {0} wurde nicht gefunden!" 'D: Die Datei {0} wurde nicht gefunden!
			' The German text ends with a tab, while the English initializer for FileNotFound does
			' not.
			FileNotFound = "Datei nicht gefunden:" & vbTab 'D: Datei nicht gefunden:\t
			Filesize = "Dateigröße" 'D: Dateigröße
			FolderEditorNotFound = "Der Ordner 'Editor' wurde nicht gefunden!"
			ForwardIsAlreadyActive = "Eine Weiterleitung ist derzeit aktiv. Möchten Sie diese deaktivieren?" 'D: Eine Weiterleitung ist derzeit aktiv. Möchten Sie diese deaktivieren?
			Forwarduserrequired = "Die Auswahl einer Vertretung ist erforderlich" 'D: Die Auswahl einer Vertretung ist erforderlich
			Friday = "Freitag" 'D: Freitag
			sFrom = "vom" 'D: von
			' Keeps all three placeholders of the English text, with {2} after the period.
			From0To1 = "Von {0} bis {1}. {2}" 'D: Von {0} bis {1}.
			Info = "Hinweis" 'D: Hinweis
			InfoForwardinfo = "{0} Weiterleitung an {1}" 'D: {0} Weiterleitung an {1}
			InitServiceMailboxError = "Fehler: Keine Verbindung zur Service Mailbox. Prüfen Sie die Zugangsdaten & Einstellungen." 'D: Fehler: Keine Verbindung zur Service Mailbox. Prüfen Sie die Zugangsdaten & Einstellungen.
			Insert1Char = "Geben Sie mindestens 1 Zeichen für die Suche ein." 'D: Geben Sie mindestens 1 Zeichen für die Suche ein.
			InstallComponent = "Installieren Sie die fehlenden Komponenten duch Starten von" 'D: Installieren Sie die fehlenden Komponenten duch Starten von
			InvalidUrl = "Keine gültige URL für den Download" 'D: Keine gültige URL für den Download
			ItemCantbeadded = "Dieser Eintrag kann nicht hinzugefügt werden." 'D: Dieser Eintrag kann nicht hinzugefügt werden.
			ItemCantbeupdated = "Dieser Eintrag kann nicht aktualisiert werden." 'D: Dieser Eintrag kann nicht aktualisiert werden.
			LicenceExpired0 = "Sie verwenden eine Version, für die Ihr aktueller Lizenzkey abgelaufen ist." 'D: Sie verwenden eine Version, für die Ihr aktueller Lizenzkey abgelaufen ist.
			LicenceVaildto = "Ihr Lizenzkey ist bis einschliesslich folgender Version gültig:" 'D: Ihr Lizenzkey ist bis einschliesslich folgender Version gültig:
			LicenceX1 = "Sie haben eine vorläufige Lizenz, die abgelaufen ist." 'D: Sie haben eine vorläufige Lizenz, die abgelaufen ist.
			LicenceX2 = "Sofern Ihre Zahlung eingegangen ist, wurde ein unbeschränkter Lizenzschlüssel versendet." 'D: Sofern Ihre Zahlung eingegangen ist, wurde ein unbeschränkter Lizenzschlüssel versendet.
			Lizences = "Lizenzen" 'D: Lizenzen
			Load = "Lade" 'D: Lade
			LocalVersion = "Lokale Version:" 'D: Lokale Version:
			Loginfailedheader = "Login fehlgeschlagen" 'D: Login fehlgeschlagen
			LogonAsAdmin = "Melden Sie sich mit 'Admin' an. / Logon with 'Admin'." 'D: Melden Sie sich mit 'Admin' an. / Logon with 'Admin'.
			Mailbox = "Postfach" 'D: Postfach
			Mailboxes = "Postfächer" 'D: Postfächer
			MailboxWithout = "Postfach: <ohne>" 'D: Postfach: <ohne>
			Monday = "Montag" 'D: Montag
			MsgError = "Fehler" 'D: Fehler
			MsgInformation = "Information" 'D: Information
			MsgQuestion = "Frage" 'D: Frage
			NoADConnection = "Keine Verbindung zum Active Directory." 'D: Keine Verbindung zum Active Directory.
			None0 = "Keine" 'D: Keine
			NotAZipFile = "Ungültige Zip-Datei:" 'D: Ungültige Zip-Datei:
			NoTemplateSetManually = "Es existiert keine Vorlage. Ändern Sie den Status manuell." 'D: Es existiert keine Vorlage. Ändern Sie den Status manuell.
			NotFound = "nicht gefunden." 'D: nicht gefunden.
			OneTier = "Eine Anzeige" 'D: Eine Anzeige
			OOFtemplateIsEmpty = "Vorlage ist leer oder existiert nicht." 'D: Vorlage ist leer oder existiert nicht.
			OOFtemplateNotFound = "Die angebene Vorlage wurde nicht gefunden. Stellen Sie sicher, dass diese existiert." 'D: Die angebene Vorlage wurde nicht gefunden. Stellen Sie sicher, dass diese existiert.
			OutOfOffice = "Out-Of-Office" 'D: Out of Office
			Path = "Pfad" 'D: Pfad
			PIA1 = "Es ist erforderlich eine Komponente 'PIA' zu installieren." 'D: Es ist erforderlich eine Komponente 'PIA' zu installieren.
			PIA2 = "Möchten Sie dies automatisch tun?" 'D: Möchten Sie dies automatisch tun?
			PIAFile = " 'vs90_piaredist.exe' im Verzeichnis galveno-manager!" 'D:  'vs90_piaredist.exe' im Verzeichnis galveno-manager!
			PIAHeader = "Fehlende Komponente" 'D: Fehlende Komponente
			PleaseSelectSubject = "Bitte tragen Sie den Grund/Betreff des Termins/Ihrer Abwesenheit ein. Diese wird im Kalender und in anderen Programmen (z.B. Outlook) angezeigt."
			PleaseSelectTemplate = "Bitte wählen Sie eine Vorlage aus der Liste." 'D: Bitte wählen Sie eine Vorlage aus der Liste.
			PleaseSelectUser = "Wählen sie einen Benutzer" 'D: Wählen sie einen Benutzer
			Question = "Frage" 'D: Frage
			ReadDatesInfo = "Lese Termine" 'D: Lese Termine
			ReadForwardingInfo = "Lese Weiterleitungs-Information" 'D: Lese Weiterleitungs-Information
			ReadMailboxes = "Postfächer und Gruppen werden eingelesen..." 'D: Postfächer und Gruppen werden eingelesen...
			ReadOoFState = "Lese Abwesenheits-Status" 'D: Lese Abwesendheits-Status
			ReadUserData = "Benutzerdaten werden eingelesen..." 'D: Benutzerdaten werden eingelesen...
			RepresentativeRights = "Stellvertreter-Rechte für" 'D: Stellvertreter-Rechte für
			Reviewer1 = "Stufe 1 (Elemente lesen)" 'D: Stufe 1 (Elemente lesen)
			Saturday = "Samstag" 'D: Samstag
			SaveForwardInfo = "Weiterleitungs-Information speichern" 'D: Weiterleitungs-Information speichern
			SaveOoFState = "Abwesenheits-Status speichern" 'D: Abwesendheits-Status speichern
			Saveto = "Speichern" 'D: Speichern
			ScheduleConfilctswithItem = "Der Termin erzeugt einen Konflikt mit folgenden Einträgen:" 'D: Der Termin erzeugt einen Konflikt mit folgenden Einträgen:
			ScheduleConfilctswithExist = "Der Termin erzeugt einen Konflikt mit einem bereits vorhandenen!" 'D: Der Termin erzeugt einen Konflikt mit einem bereits vorhandenen!
			ScheduleConfilctswithExistEndDatechanged = "Der Termin erzeugt einen Konflikt mit einem bereits vorhandenen! Das Enddatum wurde angepasst."
			NoTimeDifference = "Termin darf nicht gleiche Start und Endzeit haben." ' D: Termin darf nicht gleiche Start und Endzeit haben.
			MaximumRangeReached = "Max. Zeitraum von {0} Monaten überschritten" ' D: Max. Zeitraum von {0} Monaten überschritten
			CheckConflicts = "Prüfe auf Überschneidungen. Bitte warten..." ' D: Prüfe auf Überschneidungen. Bitte warten...
			SelectUserFirst = "Bitte wählen Sie einen Weiterleitungs-Benutzer" 'D: Bitte wählen Sie einen Weiterleitungs-Benutzer
			SetStateManually = "Setzen Sie den Abwesenheitsstatus manuell." 'D: Setzen Sie den Abwesendheitsstatus manuell.
			sGroup = "Gruppe" 'D: Gruppe
			sGroupAdd = "Gruppe hinzufügen" 'D: Gruppe hinzufügen
			ShouldIChangeorRefresh = "Soll der Status auf Abwesend gesetzt werden bzw. eine Aktualisierung erfolgen?" 'D: Soll der Status auf Abwesend gesetzt werden bzw. eine Aktualisierung erfolgen?
			Subject = "Betreff" 'D: Betreff
			Category = "Kategorie" 'D: Kategorie
			Sunday = "Sonntag" 'D: Sonntag
			TestFailed = "Test gescheitert." 'D: Test gescheitert.
			TestSuccessfull = "Test erfolgreich." 'D: Test erfolgreich.
			TheSelectedTemplate = "Die angegebene Vorlage" 'D: Die angegebene Vorlage
			thisIsVersion = "Bei dieser Version handelt es sich um:" 'D: Bei dieser Version handelt es sich um:
			ThreeTiers = "Drei Anzeigen" 'D: Drei Anzeigen
			Thuesday = "Dienstag" 'D: Dienstag
			Thursday = "Donnerstag" 'D: Donnerstag
			Today = "Heute" 'D: Heute
			TwoTiers = "Zwei Anzeigen" 'D: Zwei Anzeigen
			UpdateAfterRestart = "Ihre Software wird nach dem nächsten Start aktualisiert." 'D: Ihre Software wird nach dem nächsten Start aktualisiert.
			UsernameOrPassWrong = "Benutzername oder Passwort falsch." 'D: Benutzername oder Passwort falsch.
			VersionisUpToDate = "Diese Version ist bereits aktuell." 'D: Diese Version ist bereits aktuell.
			WaitMessageHeader = "galveno-Out-of-Office Manager | Bitte warten..." 'D: galveno-Out-of-Office Manager | Bitte warten...
			WasNotFound = "wurde nicht gefunden." 'D: wurde nicht gefunden.
			Wednesday = "Mittwoch" 'D: Mittwoch
			InsertTemplateName = "Bitte geben Sie den Namen der Vorlage ein"
			CreateNewTemplate = "Neue Vorlage erstellen"
			TemplateAlreadyExist = "Vorlage existiert bereits. Bitte geben Sie einen anderen Namen an." 'D: Vorlage existiert bereits. Bitte geben Sie einen anderen Namen an.
			TemplateAdded = "Neue Vorlage wurde hinzugefügt." 'D: Neue Vorlage wurde hinzugefügt.
			TemplateNotAdded = "Vorlage konnte nicht hinzugefügt werden." 'D: Vorlage konnte nicht hinzugefügt werden.
			TemplateUpdated = "Die Vorlage wurde aktualisiert." 'D: Die Vorlage wurde aktualisiert.
			TemplateNotUpdated = "Die Vorlage konnte nicht aktualisiert werden." 'D: Die Vorlage konnte nicht aktualisiert werden.
			notDefinedTemplateType = "Vorlagen-Typ nicht korrekt, bitte wählen Sie."
			JustWithFullAccess = "Beachten Sie, dass Sie nur Benutzer anzeigen können, für die Vollzugriff besteht."
			sDeleteQuery = "Löschen?"
			deleteAskAppointment = "Termin Löschen?"
			deleteAskAppointmentLine2 = "Beachten Sie das bei Serienterminen die komplette Terminserie gelöscht wird."
			UserNotFound = "Benutzer nicht gefunden." 'D: Benutzer nicht gefunden.
			UserAlreadyExists = "Benutzer existiert bereits"
			UserNotFoundCheckMail = "Benutzer nicht gefunden. Überprüfen Sie Benutzername und primäre E-Mail Adresse."
			UserNotFoundinContact = "Benutzer in EWS Kontakten nicht gefunden."
			ReadAppointments = "Termine werden eingelesen..."
			ReadUsers = "Benutzer werden eingelesen..."
			xtnGroupNode = "Gruppe"
			xtnOUNode = "OU"
			xtnRootNode = "Domäne"
			xtnUserNode = "Benutzer"
			UserHasNoAccess = "Sie wurden nicht als Benutzer zugewiesen."
			UserHasNoAccess1 = "Wenden Sie sich an: "
			UserHasNoAccess2 = "E-Mail: "
			' The doubled quotes are VB escaping for the quotes around Admin.
			UserHasNoAccess3 = "oder melden Sie sich als ""Admin"" an."
			UserHasNoAccess4 = "Die Software wird beendet."
			' Kept as the blank marker in German as well, so these four labels come back empty.
			lblForwardTo_OL = "@@empty"
			lblcbDeliverAndRedirect_OL = "@@empty"
			lblcbfwdInfoOnly_OL = "@@empty"
			lblNote_OL = "@@empty"
			msgDeleteAppointment = "Möchten Sie diese(n) ausgewählte(n) Termin(e) löschen?"
			msgNoAppointmensFound = "Keine Termine gefunden."
			msgNoDataFound = "Keine Daten gefunden."
			lblmsgOtherMailBox = "Postfach auswählen:"
			lblmsgNoOtherMailBox = "Sie haben keinen Zugriff auf ein anderes Postfach."
			lblmsgUserIsNothing = "Benutzer ist 'Nothing'" 'D: Benutzer ist 'Nothing'
			lblmsgActionHeaderOM = "Postfach eines anderen Benutzers öffnen"
			msgOofsettingsNothing = "Oof-Status ist 'Nothing'" 'D Ooofstatus ist 'Nothing'
			msgLanguageFileNotExist = "Sprachdatei nicht gefunden! " 'D: Sprachdatei nicht gefunden!
			lblMsgSelectBeforeApply = "Wählen Sie zunächst, dann klicken Sie auf Übernehmen"
			couldNotLogonToMailbox = "Anmeldung an Mailbox {0} fehlgeschlagen" 'D: Login Fehlgeschlagen
			msgUsernameIsEmpty = "Benutzername ist Leer" 'D: Benutzername ist Leer
			msgForwardReqired = "Die Angabe einer Stellvertretung ist erforderlich." ' D: Die Angabe einer Stellvertretung ist erforderlich.
			msgForwardPossible = "Die Angabe einer Stellvertretung ist Optional." ' D: Die Angabe einer Stellvertretung ist Optional.
			msgSymbolForSerialAppointment = "S"
			msgSymbolForMasterAppointment = "M"
			' German points to "/help.html" and English to "/help.aspx"; each language chooses its
			' own help page.
			lblMsgHelpUrl = "/help.html"
			lblMsgDisplayAppointment = "Termin anzeigen"
			lblMsgEditAppointment = "Termin bearbeiten"
			lblMsgCreateAppointment = "Neuen Termin erstellen"
			lblMsgEditRecurringAppointment = "Serien-Termin bearbeiten"
			lblMsgCreateRecurringAppointment = "Neuen Serien-Termin erstellen"
			sStartDateAfterEndDate = "Fehler: Start-Datum nach End-Datum."
			' The doubled quotes are VB escaping, so the text shows "Schalte am" in plain double
			' quotes. The 5 days must stay equal to the English text.
			sSwitchDateTooEarly = "Warnung: ""Schalte am"" mehr als 5 Tage vor Start-Datum. Bitte anpassen."
			sSwitchDateAfterStart = "Fehler: ""Schalte am"" nach Start-Datum."
			sHTMEditor = "HTM Editor" ' D: HTM Editor
			sHTMSource = "HTM Quellcode" 'D: HTM Quellcode
			sUserHeader = "Benutzer" 'D: Benutzer
			sGroupsToShow = "Gruppen anzeigen (Semikolon als Trenner)"
			sShowForwardPanel = "Weiterleitung anzeigen" 'D: Weiterleitung anzeigen
			sShowAppointmentPanel = "Termine anzeigen (Panel)" ' D: Termine anzeigen (Panel)
			sUserIsAdmin = "Benutzer ist Admin" ' D: Benutzer ist Admin
			sBackToMe = "Zurück zu mir" 'D: Back to Me
			sInCopy = "in Kopie" ' D: in Copy
			sDescription = "Description"
			sSettings = "Einstellungen" ' D: Einstellungen
			sLanguange = "Sprache" ' D: Language
			sDesign = "Design" 'D: Design
			sAbout = "Info" ' D: About
			sSignOut = "Abmelden" ' D: Sign out
			sHome = "Home" 'D: Home
			sDashboard = "Übersicht" ' D: Dashboard
			sOtherMailbox = "Anderes Postfach..." 'D: Anderes Postfach...
			sDelegates = "Stellvertreter..." ' D: Delegates...
			sOptionsGoto = "Optionen..." ' D: Options...
			sOOFTemplates = "OOF Templates" 'D: OOF Templates
			sConfigureGroupsAndPrio = "Gruppen und Priorität konfigurieren"
			sResult = "Ergebnis"
			sSeconds = "Sekunden"
			sPrio = "Prio"
			sConfigurationFilePathNotSet = "Konfiguration - Datei Pfad nicht gesetzt. Korrekten Pfad in web.config prüfen."
			sConfigurationFileNotFound = "Konfiguration - Datei {0} nicht gefunden. Korrekten Pfad in web.config prüfen."
			' Keeps the <br/> markup of the English text, so it is rendered the same way.
			sSystemErrorServiceMailbox = "System Fehler: Kann die Servicemailbox nicht initialisieren. <br/> Please contact IT Service Desk / Administrator."
			sSearchDeputyNotPossible = "Die Suche nach dem Stellvertreter konnte nicht durchgeführt werden. Es besteht keine Netzwerkverbindung." 'D: The search for the deputy was failed. The network is not available.
			sContactServiceDesk = "Bitte kontaktieren Sie Ihren zuständigen IT Service Desk." 'D: Please contact your responsible IT Service Desk.
			sYourTimezone = "Ihre Zeitzone:" ' D: Ihre Zeitzone:
			sTimezone = "Zeitzone:" ' D: Zeitzone:
			sInOffice = "Anwesend / In Office" ' D: Anwesend / In Office
			sOutofOffice  = "Abwesend / Out of Office" ' D: Abwesend / Out of Office
			sScheduled = "Nur in dieser Zeit Nachrichten senden" ' D: Nur in dieser Zeit Nachrichten senden
			sFromlbl = "Von:" ' D: Von:
			sTo = "Bis:" ' D: Bis:
			sForward = "Weiterleiten an:" ' D: Weiterleiten an:
			sYes = "Ja" ' D: Ja
			sNo = "Nein" ' D: Nein
			sDetails = "Details" ' D: Details
			sAdd = "Hinzufügen" ' D: Hinzufügen
			sNew = "Neu" ' D: Neu
			sNewSerie = "Neue Serie" ' D: Neue Serie
			sEdit = "Bearbeiten" ' D: Bearbeiten
			sDelete = "Löschen" ' D: Löschen
			sNoRecordToDisplay = "Keine Datensätze vorhanden." ' D: Keine Datensätze vorhanden.
			sStartDate = "Startdatum" 'D: Startdatum
			sfromHeader = "Von" ' D: Von
			sEndDate = "Enddatum" 'D: Enddatum
			sToHeader = "Bis" 'D: Bis
			sInfo = "Info" ' D: Info
			sForwardHeader = "Weiterleitung" ' D: Weiterleitung
			sItemId = "ID" ' D: ID
			sShowOOFMessage = "Abwesenheitstext anzeigen"
			sSetOOFwithselectedAppointment = "Mit ausgewähltem Termin Abwesenheit setzen"
			sStep1 = "Schritt 1"
			sStep2 = "Schritt 2"
			sStep3 = "Schritt 3"
			sNext = "Weiter" ' D: Weiter
			sPrevious = "Zurück" ' D: Zurück
			sLast = "Letzter" ' D: Last
			sAllDayOOF = "Ganztägig abwesend / Out Of Office" ' D: All day - out Of office
			sAsterixInputrequired = "* Eingabe erforderlich" ' D: * Input required
			sNote = "Notiz:"
			sSwitchAt = "Schalte am:" ' D: Schalte am:
			sSwitchNow = "Jetzt" ' D: Now
			sAsterixSubject = "*Subject:" ' D: *Subject:
			sTemplate = "Vorlage:" ' D: Template:
			sTemplates = "Vorlagen:" ' D: Templates:
			sSelectDelegate = "Stellvertretung auswählen" ' D: Stellvertretung auswählen
			sEMailsAreDeleted = "E-Mails werden gelöscht" ' D: E-Mails werden gelöscht
			sDeliverAndRedirect = "Nachricht an Empfänger und alternativen Empfänger übermitteln." ' D: Nachricht an Empfänger und alternativen Empfänger übermitteln.
			sInfoOnlyNoForward = "Weiterleitung nur als Vertreterinformation. E-Mail nicht weiterleiten." ' D: Weiterleitung nur als Vertreterinformation. E-Mail nicht weiterleiten.
			sAsterix = "*"
			sDeliverToFwdAdessOnly = "E-Mail weiterleiten." ' D: E-Mail weiterleiten.
			sThisViewShowJustCurrentState = "Diese Ansicht zeigt nur den aktuellen Status." ' D: Diese Ansicht zeigt nur den aktuellen Status.
			sSendOutside = "Antworten an Absender außerhalb meiner Organisation senden" ' D: Antworten an Absender außerhalb meiner Organisation senden
			sOptions = "Optionen" ' D: Optionen
			sRecipient = "Empfänger" ' D: Empfänger
			sMessageInternal = "Interne Nachricht:" ' D: Interne Nachricht:
			sMessagelbl = "Nachricht:" ' D: Nachricht:
			sUseSameMessage = "Einheitliche Nachricht für Extern und Intern" ' D: Einheitliche Nachricht für extern und intern
			SearchTwoCharsMin = "Suche (min. 2 Zeichen)" ' D: Suche (min. 2 Zeichen)
			sDefault = "Standard" ' D: Standard
			sJustCalendarEntry = "Nur Kalender-Eintrag (öffentlich)" 'D: Nur Eintrag im Kalender anzeigen
			sNoCalendarEntry = "Kein Kalendereintrag (öffentlich)" ' D: Keine Kalender-Eintrag
			sSendAll = "Allen externen Absendern antworten" ' D: Allen externen Absendern antworten
			sSendJustKnown = "Antworten nur an Absender in meiner Kontaktliste senden" ' D: Antworten nur an Absender in meiner Kontaktliste senden
			sJustPreview = "Vorschau (Änderungen werden nicht gespeichert)" ' D: Vorschau (Änderungen werden nicht gespeichert)
			sCategory = "Kategorie:" ' D: Kategorie:
			sUser = "Benutzer:" ' D: Benutzer:
			sUserEdit = "Benutzer bearbeiten"
			sUserAdd = "Benutzer hinzufügen"
			sDaily = "Täglich" ' D: Täglich
			sWeekly = "Wöchentlich" ' D: Wöchentlich
			sbMonthly = "Monatlich"
			sStartDatelbl = "Start Datum:" ' D: Start Datum:
			sOccurrences = "vorkommen (max. 20)" ' D: vorkommen (max. 20)
			sMaxDate = "(max. +11 Monate)" ' D: (Max. +11 Monate)
			sEndAfter = "Endet nach:" ' D: Endet nach:
			sEndBy = "Endet am:" ' D: Endet am:
			sDay = "Tag"
			sRecurEvery = "Wiederhole jede" ' D: Wiederhole jede
			sWeeksOn = "Woche(n) am:" ' D: Woche(n) am:
			sOfEvery = "in jedem" ' D: in jedem
			sMonth = "Monat(en)" ' D: Monat(en)
			sEvery = "Jeden" ' D: Jeden
			sDays = "Tag(e)" ' D: Tag(e)
			sSaturday = "Samstag" ' D: Samstag
			sSunday = "Sonntag" ' D: Sonntag
			sMonday = "Montag" ' D: Montag
			sTuesday = "Dienstag" ' D: Dienstag
			sWednesday = "Mittwoch" ' D: Mittwoch
			sThursday = "Donnerstag" ' D: Donnerstag
			sFriday = "Freitag" ' D: Freitag
			sCalendar = "Kalender" ' D: Kalender
			sTasks = "Aufgaben" ' D: Aufgaben
			sIncoming = "Posteingang" ' D: Inbox
			sContacts = "Kontakte" ' D: Kontakte
			sNotes = "Notizen" ' D: Notizen
			sJournal = "Journal" ' D: Journal
			sReceiveCopiesOfMeetingMessages = "Erhält Kopien der an mich gesendeten Besprechungsnachrichten" 'D: Erhält Kopien der an mich gesendeten Besprechungsnachrichten
			sViewPrivateItems = "Stellvertretung kann private Elemente sehen" ' D: Stellvertretung kann private Elemente sehen
			sSave = "Speichern" ' D: Speichern
			sOK = "OK" ' D: OK
			sClose = "Schliessen" ' D: Schliessen
			sCancel = "Abbrechen" ' D: Abbrechen
			sApply = "Übernehmen" ' D: Übernehmen
			sName = "Name" ' D: Name
			sEMail = "E-Mail Adresse" ' D: E-Mail Adresse
			sSelectUser = "Benutzer auswählen" ' D: Select user
			sPosition = "Position" ' D: Position
			sTelephone = "Telefon" ' D: Telefon
			sOffice = "Büro" ' D: Büro
			sDepartment = "Abteilung" ' D: Abteilung
			sCompany = "Firma" ' D: Firma
			sAlias = "Alias" ' D: Alias
			sSelectFromGlobalAdressList = "Namen auswählen aus Globaler Adressliste" 'D: Namen auswählen aus Globaler Adressliste
			sSearchMin2Chars = "Für eine Suche geben Sie mindestens 2 Zeichen ein und klicken Sie auf Suche starten" 'D: Für eine Suche geben Sie mindestens 2 Zeichen ein und klicken Sie auf Suche starten
			sSearchEmpty = "Leere Suche.Für eine Suche Benutzernamen oder die Email eingeben"
			sGroupAlreadyExists = "Gruppe existiert bereits"
			sInvalidSearchInput = "Nicht erlaubte Zeichen '<' und '>' entfernen"
			sGrpSearchEmpty = "Leere Suche.Gruppennamen eingeben"
			sSearchlbl = "Suche:" ' D: Suche:
			sMaxresults = "Max Ergebnisse:" ' D: Max Ergebnisse:
			sSearch = "Suchen" ' D: Suchen
			sStartSearch = "Suche starten" ' D: Suche starten
			sSearchRunning = "Suche läuft..."
			sGALAdmin = "Globale Adressliste (Administrator)" ' D: Globale Adressliste (Administrator)
			sDelegatesUser = "Stellvertreter (Benutzer)" ' D: Stellvertreter (Benutzer)
			sRequiredUsername = "Benuterzername ungültig" ' D: Benuterzername ungültig
			sPasswordRequired = "Passwort erforderlich" ' D: Passwort erforderlich
			slogonlocalCred = "Anmeldung am lokalen Konto."
			slogonO365cred = "Anmeldung am Office 365 Konto."
			sUserName = "Benutzername" ' D: Benutzername
			sEmailOrUserName = "E-Mail-Adresse oder Benutzername" ' D: E-Mail-Adresse oder Benutzername
			sPassword = "Passwort" ' D: Passwort
			sLogin = "Anmelden" ' D: Anmelden
			sRememberMe = "Angemeldet bleiben" ' D: Angemeldet bleiben
			sShowEmail = "E-Mail Addresse anzeigen" 'D: E-Mail Addresse anzeigen
		Else
			' We are done.
		End If
	End Sub

	Public Function ReturnLngString(ByVal key As LngString) As String
		Dim return_str As String = GetReturnLngString(key)
		' Only the exact marker is blanked. A value such as "@@empty " with a trailing space is
		' returned as it stands.
		Return If(return_str = "@@empty", String.Empty, return_str)
	End Function

	''' <summary>
	''' Maps each enum member to its field by name, so the enum's declaration order has no effect on
	''' the result. Adding a text takes five matching edits: the field with its English default, the
	''' enum member, the GetLngValue line, the German assignment, and a Case here.
	''' </summary>
	Private Function GetReturnLngString(ByVal key As LngString) As String
		Select Case key
			Case LngString.InputRequired : Return InputRequired
			Case LngString.sSubject : Return sSubject
			Case LngString.sMessage : Return sMessage
			Case LngString.sSendFeedBack : Return sSendFeedBack
			Case LngString.FeedbackWasSent : Return FeedbackWasSent

			Case LngString.FreeBusySameTime : Return FreeBusySameTime
			Case LngString.FreeBusyCheckOK : Return FreeBusyCheckOK
			Case LngString.FreeBusyReadState : Return FreeBusyReadState
			Case LngString.FreeBusyError : Return FreeBusyError

			Case LngString.Startdatepast : Return Startdatepast
			Case LngString.EndatemustbegreaterthenStartdate : Return EndatemustbegreaterthenStartdate
			Case LngString.Endatemaximummonthreached : Return Endatemaximummonthreached
			Case LngString.ErrorinRecurevery : Return ErrorinRecurevery
			Case LngString.NoWeekdayselected : Return NoWeekdayselected
			Case LngString.EmailEmptyOrInvalid : Return EmailEmptyOrInvalid
			Case LngString.AppointmentWithoutSeries : Return AppointmentWithoutSeries
			Case LngString.AppointmentWithSeries : Return AppointmentWithSeries
			Case LngString.AppointmentWithSeriesNoEdit : Return AppointmentWithSeriesNoEdit
			Case LngString.MainSettingsNotFound : Return MainSettingsNotFound
			Case LngString.ContactServiceDesk : Return ContactServiceDesk

			Case LngString.sof : Return sof
			Case LngString.Aborted : Return Aborted
			Case LngString.Author2 : Return Author2
			Case LngString.backToVersion : Return backToVersion
			Case LngString.calculate : Return calculate
			Case LngString.Cancelled : Return Cancelled
			Case LngString.CanSetOnlyFullDay : Return CanSetOnlyFullDay
			Case LngString.CantSelectYourself : Return CantSelectYourself
			Case LngString.contact : Return contact
			Case LngString.ContactSupport : Return ContactSupport
			Case LngString.CouldNotDeleteInPersonal : Return CouldNotDeleteInPersonal
			Case LngString.CouldNotDeleteInPublic : Return CouldNotDeleteInPublic
			Case LngString.CouldNotSetInPersonal : Return CouldNotSetInPersonal
			Case LngString.CouldNotSetInPublic : Return CouldNotSetInPublic
			Case LngString.CurrentDayinRange : Return CurrentDayinRange
			Case LngString.DataBaseNotFound : Return DataBaseNotFound
			Case LngString.DateNotInRange : Return DateNotInRange
			Case LngString.DateTodeleteIncludeCurrent : Return DateTodeleteIncludeCurrent
			Case LngString.DirCIManager : Return DirCIManager
			Case LngString.DownloadAborted : Return DownloadAborted
			Case LngString.DownloadErrorOccured : Return DownloadErrorOccured
			Case LngString.DownloadFileNotExist : Return DownloadFileNotExist
			Case LngString.Downloading : Return Downloading
			Case LngString.DownloadServerError : Return DownloadServerError
			Case LngString.Downloadspeed : Return Downloadspeed
			Case LngString.DownloadSuccesfull : Return DownloadSuccesfull
			Case LngString.Editor3 : Return Editor3
			Case LngString.ErrorDeleteTemplate : Return ErrorDeleteTemplate
			Case LngString.ErrorInfo : Return ErrorInfo
			Case LngString.ErrorInitZip : Return ErrorInitZip
			Case LngString.File : Return File
			Case LngString.File0NotFound : Return File0NotFound
			Case LngString.FileNotFound : Return FileNotFound
			Case LngString.Filesize : Return Filesize
			Case LngString.FolderEditorNotFound : Return FolderEditorNotFound
			Case LngString.ForwardIsAlreadyActive : Return ForwardIsAlreadyActive
			Case LngString.Forwarduserrequired : Return Forwarduserrequired
			Case LngString.Friday : Return Friday
			Case LngString.sFrom : Return sFrom
			Case LngString.From0To1 : Return From0To1
			Case LngString.Info : Return Info
			Case LngString.InfoForwardinfo : Return InfoForwardinfo
			Case LngString.InitServiceMailboxError : Return InitServiceMailboxError
			Case LngString.Insert1Char : Return Insert1Char
			Case LngString.InstallComponent : Return InstallComponent
			Case LngString.InvalidUrl : Return InvalidUrl
			Case LngString.ItemCantbeadded : Return ItemCantbeadded
			Case LngString.ItemCantbeupdated : Return ItemCantbeupdated
			Case LngString.LicenceExpired0 : Return LicenceExpired0
			Case LngString.LicenceVaildto : Return LicenceVaildto
			Case LngString.LicenceX1 : Return LicenceX1
			Case LngString.LicenceX2 : Return LicenceX2
			Case LngString.Lizences : Return Lizences
			Case LngString.Load : Return Load
			Case LngString.LocalVersion : Return LocalVersion
			Case LngString.Loginfailedheader : Return Loginfailedheader
			Case LngString.LogonAsAdmin : Return LogonAsAdmin
			Case LngString.Mailbox : Return Mailbox
			Case LngString.Mailboxes : Return Mailboxes
			Case LngString.MailboxWithout : Return MailboxWithout
			Case LngString.Monday : Return Monday
			Case LngString.MsgError : Return MsgError
			Case LngString.MsgInformation : Return MsgInformation
			Case LngString.MsgQuestion : Return MsgQuestion
			Case LngString.NoADConnection : Return NoADConnection
			Case LngString.None0 : Return None0
			Case LngString.NotAZipFile : Return NotAZipFile
			Case LngString.NoTemplateSetManually : Return NoTemplateSetManually
			Case LngString.NotFound : Return NotFound
			Case LngString.OneTier : Return OneTier
			Case LngString.OOFtemplateIsEmpty : Return OOFtemplateIsEmpty
			Case LngString.OOFtemplateNotFound : Return OOFtemplateNotFound
			Case LngString.OutOfOffice : Return OutOfOffice
			Case LngString.Path : Return Path
			Case LngString.PIA1 : Return PIA1
			Case LngString.PIA2 : Return PIA2
			Case LngString.PIAFile : Return PIAFile
			Case LngString.PIAHeader : Return PIAHeader
			Case LngString.PleaseSelectSubject : Return PleaseSelectSubject
			Case LngString.PleaseSelectTemplate : Return PleaseSelectTemplate
			Case LngString.PleaseSelectUser : Return PleaseSelectUser
			Case LngString.Question : Return Question
			Case LngString.ReadDatesInfo : Return ReadDatesInfo
			Case LngString.ReadForwardingInfo : Return ReadForwardingInfo
			Case LngString.ReadMailboxes : Return ReadMailboxes
			Case LngString.ReadOoFState : Return ReadOoFState
			Case LngString.ReadUserData : Return ReadUserData
			Case LngString.RepresentativeRights : Return RepresentativeRights
			Case LngString.Reviewer1 : Return Reviewer1
			Case LngString.Saturday : Return Saturday
			Case LngString.SaveForwardInfo : Return SaveForwardInfo
			Case LngString.SaveOoFState : Return SaveOoFState
			Case LngString.Saveto : Return Saveto
			Case LngString.ScheduleConfilctswithItem : Return ScheduleConfilctswithItem
			Case LngString.ScheduleConfilctswithExist : Return ScheduleConfilctswithExist
			Case LngString.NoTimeDifference : Return NoTimeDifference
			Case LngString.MaximumRangeReached : Return MaximumRangeReached
			Case LngString.CheckConflicts : Return CheckConflicts
			Case LngString.ScheduleConfilctswithExistEndDatechanged : Return ScheduleConfilctswithExistEndDatechanged

			Case LngString.SelectUserFirst : Return SelectUserFirst
			Case LngString.SetStateManually : Return SetStateManually
			Case LngString.sGroup : Return sGroup
			Case LngString.ShouldIChangeorRefresh : Return ShouldIChangeorRefresh
			Case LngString.Subject : Return Subject
			Case LngString.Category : Return Category
			Case LngString.Sunday : Return Sunday
			Case LngString.TestFailed : Return TestFailed
			Case LngString.TestSuccessfull : Return TestSuccessfull
			Case LngString.TheSelectedTemplate : Return TheSelectedTemplate
			Case LngString.thisIsVersion : Return thisIsVersion
			Case LngString.ThreeTiers : Return ThreeTiers
			Case LngString.Thuesday : Return Thuesday
			Case LngString.Thursday : Return Thursday
			Case LngString.Today : Return Today
			Case LngString.TwoTiers : Return TwoTiers
			Case LngString.UpdateAfterRestart : Return UpdateAfterRestart
			Case LngString.UsernameOrPassWrong : Return UsernameOrPassWrong
			Case LngString.VersionisUpToDate : Return VersionisUpToDate
			Case LngString.WaitMessageHeader : Return WaitMessageHeader
			Case LngString.WasNotFound : Return WasNotFound
			Case LngString.Wednesday : Return Wednesday
			Case LngString.xtnGroupNode : Return xtnGroupNode
			Case LngString.xtnOUNode : Return xtnOUNode
			Case LngString.xtnRootNode : Return xtnRootNode
			Case LngString.xtnUserNode : Return xtnUserNode

			Case LngString.InsertTemplateName : Return InsertTemplateName
			Case LngString.CreateNewTemplate : Return CreateNewTemplate
			Case LngString.TemplateAlreadyExist : Return TemplateAlreadyExist
			Case LngString.TemplateAdded : Return TemplateAdded
			Case LngString.TemplateNotAdded : Return TemplateNotAdded
			Case LngString.TemplateUpdated : Return TemplateUpdated
			Case LngString.TemplateNotUpdated : Return TemplateNotUpdated

			Case LngString.sDeleteQuery : Return sDeleteQuery
			Case LngString.deleteAskAppointment : Return deleteAskAppointment
			Case LngString.deleteAskAppointmentLine2 : Return deleteAskAppointmentLine2
			Case LngString.UserNotFound : Return UserNotFound
			Case LngString.UserAlreadyExists : Return UserAlreadyExists
			Case LngString.UserNotFoundCheckMail : Return UserNotFoundCheckMail
			Case LngString.UserNotFoundinContact : Return UserNotFoundinContact
			Case LngString.ReadAppointments : Return ReadAppointments
			Case LngString.ReadUsers : Return ReadUsers

			Case LngString.notDefinedTemplateType : Return notDefinedTemplateType
			Case LngString.JustWithFullAccess : Return JustWithFullAccess
			Case LngString.UserHasNoAccess : Return UserHasNoAccess
			Case LngString.UserHasNoAccess1 : Return UserHasNoAccess1
			Case LngString.UserHasNoAccess2 : Return UserHasNoAccess2
			Case LngString.UserHasNoAccess3 : Return UserHasNoAccess3
			Case LngString.UserHasNoAccess4 : Return UserHasNoAccess4
			Case LngString.lblForwardTo_OL : Return lblForwardTo_OL
			Case LngString.lblcbDeliverAndRedirect_OL : Return lblcbDeliverAndRedirect_OL
			Case LngString.lblcbfwdInfoOnly_OL : Return lblcbfwdInfoOnly_OL
			Case LngString.lblNote_OL : Return lblNote_OL

			Case LngString.msgDeleteAppointment : Return msgDeleteAppointment
			Case LngString.msgNoAppointmensFound : Return msgNoAppointmensFound
			Case LngString.msgNoDataFound : Return msgNoDataFound
			Case LngString.lblmsgOtherMailBox : Return lblmsgOtherMailBox
			Case LngString.lblmsgNoOtherMailBox : Return lblmsgNoOtherMailBox
			Case LngString.lblmsgUserIsNothing : Return lblmsgUserIsNothing
			Case LngString.lblmsgActionHeaderOM : Return lblmsgActionHeaderOM
			Case LngString.msgOofsettingsNothing : Return msgOofsettingsNothing
			Case LngString.msgLanguageFileNotExist : Return msgLanguageFileNotExist
			Case LngString.lblMsgSelectBeforeApply : Return lblMsgSelectBeforeApply

			Case LngString.couldNotLogonToMailbox : Return couldNotLogonToMailbox
			Case LngString.msgUsernameIsEmpty : Return msgUsernameIsEmpty
			Case LngString.msgForwardReqired : Return msgForwardReqired
			Case LngString.msgForwardPossible : Return msgForwardPossible
			Case LngString.msgSymbolForSerialAppointment : Return msgSymbolForSerialAppointment
			Case LngString.msgSymbolForMasterAppointment : Return msgSymbolForMasterAppointment
			Case LngString.lblMsgHelpUrl : Return lblMsgHelpUrl
			Case LngString.lblMsgDisplayAppointment : Return lblMsgDisplayAppointment
			Case LngString.lblMsgEditAppointment : Return lblMsgEditAppointment
			Case LngString.lblMsgCreateAppointment : Return lblMsgCreateAppointment
			Case LngString.lblMsgEditRecurringAppointment : Return lblMsgEditRecurringAppointment
			Case LngString.lblMsgCreateRecurringAppointment : Return lblMsgCreateRecurringAppointment
			Case LngString.sStartDateAfterEndDate : Return sStartDateAfterEndDate
			Case LngString.sSwitchDateTooEarly : Return sSwitchDateTooEarly
			Case LngString.sSwitchDateAfterStart : Return sSwitchDateAfterStart

			Case LngString.sHTMEditor : Return sHTMEditor
			Case LngString.sHTMSource : Return sHTMSource
			Case LngString.sUserHeader : Return sUserHeader
			Case LngString.sGroupsToShow : Return sGroupsToShow
			Case LngString.sShowForwardPanel : Return sShowForwardPanel
			Case LngString.sShowAppointmentPanel : Return sShowAppointmentPanel
			Case LngString.sUserIsAdmin : Return sUserIsAdmin
			Case LngString.sGroupAdd : Return sGroupAdd
			Case LngString.sBackToMe : Return sBackToMe
			Case LngString.sInCopy : Return sInCopy
			Case LngString.sDescription : Return sDescription
			Case LngString.sSettings : Return sSettings
			Case LngString.sLanguange : Return sLanguange
			Case LngString.sDesign : Return sDesign
			Case LngString.sAbout : Return sAbout
			Case LngString.sSignOut : Return sSignOut
			Case LngString.sHome : Return sHome
			Case LngString.sDashboard : Return sDashboard
			Case LngString.sOtherMailbox : Return sOtherMailbox
			Case LngString.sDelegates : Return sDelegates
			Case LngString.sOptionsGoto : Return sOptionsGoto
			Case LngString.sOOFTemplates : Return sOOFTemplates

			Case LngString.sConfigureGroupsAndPrio : Return sConfigureGroupsAndPrio
			Case LngString.sResult : Return sResult
			Case LngString.sSeconds : Return sSeconds
			Case LngString.sPrio : Return sPrio
			Case LngString.sConfigurationFileNotFound : Return sConfigurationFileNotFound
			Case LngString.sConfigurationFilePathNotSet : Return sConfigurationFilePathNotSet
			Case LngString.sSystemErrorServiceMailbox : Return sSystemErrorServiceMailbox
			Case LngString.sSearchDeputyNotPossible : Return sSearchDeputyNotPossible
			Case LngString.sContactServiceDesk : Return sContactServiceDesk
			Case LngString.sYourTimezone : Return sYourTimezone
			Case LngString.sTimezone : Return sTimezone
			Case LngString.sInOffice : Return sInOffice
			Case LngString.sOutofOffice : Return sOutofOffice
			Case LngString.sScheduled : Return sScheduled
			Case LngString.sFromlbl : Return sFromlbl
			Case LngString.sTo : Return sTo
			Case LngString.sForward : Return sForward
			Case LngString.sYes : Return sYes
			Case LngString.sNo : Return sNo
			Case LngString.sDetails : Return sDetails
			Case LngString.sAdd : Return sAdd
			Case LngString.sNew : Return sNew
			Case LngString.sNewSerie : Return sNewSerie
			Case LngString.sEdit : Return sEdit
			Case LngString.sDelete : Return sDelete
			Case LngString.sNoRecordToDisplay : Return sNoRecordToDisplay
			Case LngString.sStartDate : Return sStartDate
			Case LngString.sfromHeader : Return sfromHeader
			Case LngString.sEndDate : Return sEndDate
			Case LngString.sToHeader : Return sToHeader
			Case LngString.sInfo : Return sInfo
			Case LngString.sForwardHeader : Return sForwardHeader
			Case LngString.sItemId : Return sItemId
			Case LngString.sShowOOFMessage : Return sShowOOFMessage
			Case LngString.sSetOOFwithselectedAppointment : Return sSetOOFwithselectedAppointment
			Case LngString.sStep1 : Return sStep1
			Case LngString.sStep2 : Return sStep2
			Case LngString.sStep3 : Return sStep3
			Case LngString.sNext : Return sNext
			Case LngString.sPrevious : Return sPrevious
			Case LngString.sLast : Return sLast
			Case LngString.sAllDayOOF : Return sAllDayOOF
			Case LngString.sAsterixInputrequired : Return sAsterixInputrequired
			Case LngString.sNote : Return sNote
			Case LngString.sSwitchAt : Return sSwitchAt
			Case LngString.sSwitchNow : Return sSwitchNow
			Case LngString.sAsterixSubject : Return sAsterixSubject
			Case LngString.sTemplate : Return sTemplate
			Case LngString.sTemplates : Return sTemplates
			Case LngString.sSelectDelegate : Return sSelectDelegate
			Case LngString.sEMailsAreDeleted : Return sEMailsAreDeleted
			Case LngString.sDeliverAndRedirect : Return sDeliverAndRedirect
			Case LngString.sInfoOnlyNoForward : Return sInfoOnlyNoForward
			Case LngString.sAsterix : Return sAsterix
			Case LngString.sDeliverToFwdAdessOnly : Return sDeliverToFwdAdessOnly
			Case LngString.sThisViewShowJustCurrentState : Return sThisViewShowJustCurrentState
			Case LngString.sSendOutside : Return sSendOutside
			Case LngString.sOptions : Return sOptions
			Case LngString.sRecipient : Return sRecipient
			Case LngString.sMessageInternal : Return sMessageInternal
			Case LngString.sMessagelbl : Return sMessagelbl
			Case LngString.sUseSameMessage : Return sUseSameMessage
			Case LngString.SearchTwoCharsMin : Return SearchTwoCharsMin
			Case LngString.sDefault : Return sDefault
			Case LngString.sJustCalendarEntry : Return sJustCalendarEntry
			Case LngString.sNoCalendarEntry : Return sNoCalendarEntry
			Case LngString.sSendAll : Return sSendAll
			Case LngString.sSendJustKnown : Return sSendJustKnown
			Case LngString.sJustPreview : Return sJustPreview
			Case LngString.sCategory : Return sCategory
			Case LngString.sUser : Return sUser
			Case LngString.sUserEdit : Return sUserEdit
			Case LngString.sUserAdd : Return sUserAdd
			Case LngString.sDaily : Return sDaily
			Case LngString.sWeekly : Return sWeekly
			Case LngString.sbMonthly : Return sbMonthly
			Case LngString.sStartDatelbl : Return sStartDatelbl
			Case LngString.sOccurrences : Return sOccurrences
			Case LngString.sMaxDate : Return sMaxDate
			Case LngString.sEndAfter : Return sEndAfter
			Case LngString.sEndBy : Return sEndBy
			Case LngString.sDay : Return sDay
			Case LngString.sRecurEvery : Return sRecurEvery
			Case LngString.sWeeksOn : Return sWeeksOn
			Case LngString.sOfEvery : Return sOfEvery
			Case LngString.sMonth : Return sMonth
			Case LngString.sEvery : Return sEvery
			Case LngString.sDays : Return sDays
			Case LngString.sSaturday : Return sSaturday
			Case LngString.sSunday : Return sSunday
			Case LngString.sMonday : Return sMonday
			Case LngString.sTuesday : Return sTuesday
			Case LngString.sWednesday : Return sWednesday
			Case LngString.sThursday : Return sThursday
			Case LngString.sFriday : Return sFriday
			Case LngString.sCalendar : Return sCalendar
			Case LngString.sTasks : Return sTasks
			Case LngString.sIncoming : Return sIncoming
			Case LngString.sContacts : Return sContacts
			Case LngString.sNotes : Return sNotes
			Case LngString.sJournal : Return sJournal
			Case LngString.sReceiveCopiesOfMeetingMessages : Return sReceiveCopiesOfMeetingMessages
			Case LngString.sViewPrivateItems : Return sViewPrivateItems
			Case LngString.sSave : Return sSave
			Case LngString.sOK : Return sOK
			Case LngString.sClose : Return sClose
			Case LngString.sCancel : Return sCancel
			Case LngString.sApply : Return sApply
			Case LngString.sName : Return sName
			Case LngString.sEMail : Return sEMail
			Case LngString.sSelectUser : Return sSelectUser
			Case LngString.sPosition : Return sPosition
			Case LngString.sTelephone : Return sTelephone
			Case LngString.sOffice : Return sOffice
			Case LngString.sDepartment : Return sDepartment
			Case LngString.sCompany : Return sCompany
			Case LngString.sAlias : Return sAlias
			Case LngString.sSelectFromGlobalAdressList : Return sSelectFromGlobalAdressList
			Case LngString.sSearchMin2Chars : Return sSearchMin2Chars
			Case LngString.sSearchEmpty : Return sSearchEmpty
			Case LngString.sGroupAlreadyExists : Return sGroupAlreadyExists
			Case LngString.sInvalidSearchInput : Return sInvalidSearchInput
			Case LngString.sGrpSearchEmpty : Return sGrpSearchEmpty
			Case LngString.sSearchlbl : Return sSearchlbl
			Case LngString.sMaxresults : Return sMaxresults
			Case LngString.sSearch : Return sSearch
			Case LngString.sStartSearch : Return sStartSearch
			Case LngString.sSearchRunning : Return sSearchRunning
			Case LngString.sGALAdmin : Return sGALAdmin
			Case LngString.sDelegatesUser : Return sDelegatesUser
			Case LngString.sRequiredUsername : Return sRequiredUsername
			Case LngString.sPasswordRequired : Return sPasswordRequired
			Case LngString.slogonlocalCred : Return slogonlocalCred
			Case LngString.slogonO365cred : Return slogonO365cred
			Case LngString.sUserName : Return sUserName
			Case LngString.sEmailOrUserName : Return sEmailOrUserName
			Case LngString.sPassword : Return sPassword
			Case LngString.sLogin : Return sLogin
			Case LngString.sRememberMe : Return sRememberMe
			Case LngString.sShowEmail : Return sShowEmail
			' Any key without its own Case, including an integer cast to LngString outside the
			' declared range, gets this marker rather than an exception.
			Case Else
				Return "-NOT-FOUND-"
		End Select
	End Function

End Class
