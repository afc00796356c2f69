' Holds the application's configuration as one mutable object of auto-properties. Defaults are set
' twice: first by property initializers, then by the constructor. The constructor writes the
' backing fields directly, so its value wins wherever the two differ. A few shared members stand
' apart from instances: AppPath finds the running assembly's folder, Reload raises a class-wide
' update flag, and CheckSettings forwards to CheckMySettings. Many values are kept as strings,
' including dates, a color and semicolon-separated number lists, so callers must parse them.
Imports System.Security
Imports Independentsoft.Exchange

Public Class Settings
    Public Property HourMode() As Integer = 60
    Public Property ShowOOFUsersInTree() As Boolean
    Public Property ShowStateinGroup() As Boolean

    ''' <summary>
    ''' Shared by every Settings instance and starts True; Reload is the only member here that
    ''' assigns it, and always to True.
    ''' </summary>
    Private Shared _needUpdate As Boolean = True


    Public Property LicenceFromCICloudPortal() As Boolean = False

    Public Property UseOauth() As Boolean = False

    Public Property IsCIPVerified() As Boolean = False

    Public Property CustomerID() As String = String.Empty
    Public Property WebCode() As String = String.Empty

#Region "Basis Einst"

    Public Property ForwardOverADOnly() As Boolean = False
    ''' <summary>
    ''' The initializer gives True, but the constructor resets the backing field to False, so a new
    ''' instance reports False.
    ''' </summary>
    Public Property ForwardInRuleAsAttachent() As Boolean = True
    Public Property DeleteADForwardingToo() As Boolean = True
    Public Property allowAccessToFAUser() As Boolean = False
    Public Property allowAccessToDelegate() As Boolean = False

    Public Property AllowAdminViewInUserdialog() As Boolean = False

    Public Property showMeButton() As Boolean = False

    Public Property GroupADFilter1() As String = ""
    Public Property GroupADFilter2() As String = ""
    Public Property GroupADFilter3() As String = ""

    ''' <summary>
    ''' Stored as the decimal text of Color.ToArgb, a signed Int32. PaleGreen is 0xFF98FB98, which
    ''' becomes "-6751336" because the alpha byte is 255, so read it back with Integer.Parse and
    ''' Color.FromArgb.
    ''' </summary>
    Public Property RequiredColor() As String = Drawing.Color.PaleGreen.ToArgb.ToString

    Public Property AutoSyncAd2Contact() As Boolean = False
    ''' <summary>
    ''' A date kept as text in the dd.MM.yyyy shape, which is also DateFormatString's default, so
    ''' parse it with that exact format rather than the current culture.
    ''' </summary>
    Public Property AD2ContactLastSyncDate() As String = "01.01.2000"
    Public Property NoReadOnStartup() As Boolean = False
    Public Property UserDialogNCP() As Boolean = False

    ''' <summary>
    ''' Semicolon-separated list of eight integers; the constructor assigns the same string again.
    ''' </summary>
    Public Property GALDisplay() As String = "16;12;12;12;12;12;12;12"
    Public Property DEFSubject() As New List(Of clsSubject)
    Public Property DEFSubject_All_Languages() As New List(Of clsSubject)

#End Region

    ''' <summary>
    ''' Directory of the file the Settings assembly was loaded from, computed anew on every read
    ''' through FileInfo.DirectoryName.
    ''' </summary>
    Public Shared ReadOnly Property AppPath As String
        Get
            Dim fi As New IO.FileInfo(GetType(Settings).Assembly.Location)
            Return fi.DirectoryName
        End Get
    End Property

    ''' <summary>
    ''' Returns whatever CheckMySettings returns; Friend limits callers to this assembly.
    ''' </summary>
    Friend Shared Function CheckSettings() As Boolean
        Return CheckMySettings()
    End Function

    ''' <summary>
    ''' Only raises the shared flag; no values are reread here, so any refresh depends on code that
    ''' reads _needUpdate.
    ''' </summary>
    Public Shared Sub Reload()
        _needUpdate = True
    End Sub


    ''' <summary>
    ''' The constructor fills this with six semicolon-separated values, each 3.
    ''' </summary>
    Public Property DelegateConfig() As String

    Public Property User() As String
    Public Property Password() As String
    Public Property Domain() As String
    Public Property ExchangeServer() As String
    Public Property UseSSL2010() As Boolean = True

    Public Property EWSMail() As String
    Public Property EWSServerUrl() As String
    Public Property EWSSettingsUrl() As String
    Public Property AllowDelegateAccess() As Boolean
    Public Property GroupDelegate() As String
    Public Property GroupTemplates() As String

    Public Property HideCategoryMail() As String
    Public Property AdminPass() As String
    Public Property Name() As String
    Public Property EMail() As String
    Public Property INI_Username() As String
    ''' <summary>
    ''' The initializer says 1 but the constructor overrides it to 10; likewise INI_MaintenanceDate
    ''' below ends up as "20.07.2008" rather than its initializer value.
    ''' </summary>
    Public Property INI_Quantity() As Integer = 1
    Public Property INI_MaintenanceDate() As String = "01.01.2010"
    Public Property INI_MaintenanceDuration() As Integer = 1
    Public Property INI_Serial() As String
    Public Property Dayfinder() As Integer
    Public Property maxLoadBevoreMonth() As Integer = 9
    Public Property maxLoadAfterMonth() As Integer = 13
    Public Property maxLoadBevoreItems() As Integer = 100
    Public Property maxAppointmentDuration() As Integer = 6
    Public Property StartDayOfWeek() As Integer
    Public Property DaysOfWeek() As Integer = 5
    Public Property SetOnly() As Boolean
    Public Property SetPublic() As Boolean
    Public Property SetLocal() As Boolean
    Public Property PublicFolder() As String
    Public Property PublicText() As String
    Public Property MultiServer() As Boolean = True
    Public Property DateFormatString() As String
    Public Property AllowEMailAccess() As Boolean

    ''' <summary>
    ''' An explicit backing field whose name differs from the property's, so the constructor must
    ''' assign _AllowEMailGroup to set AllowEMailAccessGroup.
    ''' </summary>
    Private _AllowEMailGroup As String
    Public Property AllowEMailAccessGroup() As String
        Get
            Return _AllowEMailGroup
        End Get
        Set(value As String)
            _AllowEMailGroup = value
        End Set
    End Property

    Public Property AllowTask() As Boolean
    Public Property ShowCalendarOptions() As Boolean
    Public Property AllowRecurrenceApps() As Boolean = True
    Public Property SendDelegateReport() As Boolean
    Public Property AllowCalendar() As Boolean
    Public Property ShowADPickerBn() As Boolean
    Public Property ShowCNOUSelector() As Boolean
    Public Property ShowADGroupSelector() As Boolean
    Public Property ShowOUSelector() As Boolean

    Public Property chkResetOofRules() As Boolean

    ''' <summary>
    ''' Zero by initializer, but the constructor sets 9, so a new instance reports 9.
    ''' </summary>
    Public Property BgwWorkersCount() As Integer = 0

    Public Property WLBActive() As Boolean = False
    Public Property WLBAllowPrivate() As Boolean
    Public Property WLBGroup() As String

    Public Property LowerCaseMail() As Boolean = False
    Public Property AllowTimeLine() As Boolean
    Public Property SubjectOnlyFromList() As Boolean

    ''' <summary>
    ''' Same pattern as AllowEMailAccessGroup: the constructor's "2010" lands in this field, and the
    ''' value is a string, not a number.
    ''' </summary>
    Private _ExchangeServerVersion As String
    Public Property ExchangeSrvVersion() As String
        Get
            Return _ExchangeServerVersion
        End Get
        Set(value As String)
            _ExchangeServerVersion = value
        End Set
    End Property

    Public Property SaveOOFState() As Boolean
    Public Property HideUserPreview() As Boolean
    Public Property TemplateDir() As String
    Public Property Shutdown() As String
    Public Property MailLogsOverMail() As Boolean
    Public Property SendLogJustOnError() As Boolean
    Public Property MailServer() As String
    Public Property MailUser() As String
    Public Property MailPass() As String
    Public Property MailTo() As String
    Public Property MailFrom() As String
    Public Property MailSubject() As String
    Public Property AllowScheduled() As Boolean
    Public Property JustSwitchFullDay() As Boolean
    Public Property AllowDateTemplate() As Boolean

    Public Property PublicFolderIsRessourceMailbox() As Boolean = False

    Public Property ClpAdmin() As String
    Public Property ClpUser() As String
    Public Property MoreDomains() As String
    Public Property xtensionAttribut() As String = "15"

    Public Property SwichtAtAdjust() As Integer = 0

    ''' <summary>
    ''' These lists and the dictionary are created by initializers before the constructor body runs,
    ''' and the constructor leaves them empty.
    ''' </summary>
    Public Property GroupInfoList() As New List(Of GroupModel)
    Public Property UsersTable() As New List(Of UsersTableReader)
    Public Property Templates() As New List(Of String)

    Public Property TemplateContentdict() As New Dictionary(Of String, String)

    ''' <summary>
    ''' Initializers run first, then this body overwrites most backing fields. VB names an
    ''' auto-property's hidden field with a leading underscore and matches it case-insensitively, so
    ''' _exchangeServer here is the field behind ExchangeServer.
    ''' </summary>
    Public Sub New()
    
        Try


            _exchangeServer = ""
            _MultiServer = True
            _ExchangeServerVersion = "2010"
            _useSSL2010 = True
            _user = "oofadmin"
            _password = ""
            _domain = ""
            _EWSMail = ""
            _EWSServerUrl = ""
            _EWSSettingsUrl = ""
            _Dayfinder = 30
            _DaysOfWeek = 5
            _StartDayOfWeek = 0
            _SetOnly = True
            _AllowScheduled = True
            _AllowDateTemplate = False
            _ShowCalendarOptions = False
            _SetLocal = False
            _SetPublic = False
            _clpAdmin = String.Empty
            _clpUser = String.Empty
            _maxAppointmentDuration = 6
            _PublicFolder = "Abwesend"
            _PublicText = "@@sn, @@givenName"
            _DateFormatString = "dd.MM.yyyy"
            _PublicFolderIsRessourceMailbox = False
            _ForwardOverADOnly = False
            _ForwardInRuleAsAttachent = False
            _DeleteADForwardingToo = True
            _AutoSyncAd2Contact = False
            _AD2ContactLastSyncDate = "01.01.2000"
            _NoReadOnStartup = False
            _UserDialogNCP = False
            _GALDisplay = "16;12;12;12;12;12;12;12"
            _AllowEMailAccess = False
            _AllowTask = False
            _AllowCalendar = False
            _AllowEMailGroup = ""
            _HideCategoryMail = ""
            _AllowDelegateAccess = False
            _GroupDelegate = ""
            _DelegateConfig = "3;3;3;3;3;3"
            _SendDelegateReport = False
            _justSwitchFullDay = False
            _adminPass = "admin"
            _Name = "Ihr Name für Hilfe"
            _EMail = "Ihre E-Mail Adresse für Hilfe"
            _SubjectOnlyFromList = False
            _SaveOOFState = True
            _allowTimeline = False
            _hideUserPreview = False
            _TemplateDir = "Vorlagen"
            _xtensionAttribut = "15"
            _LowerCaseMail = False
            _chkResetOofRules = False
            _ShowADPickerBn = False
            _ShowCNOUSelector = False
            _ShowADGroupSelector = False
            _ShowOUSelector = False
            _MailLogsOverMail = False
            _MailServer = ""
            _MailUser = ""
            _MailPass = ""
            _MailTo = ""
            _MailFrom = ""
            _MailSubject = ""

            _INI_Username = "Trial User"
            _INI_Quantity = 10
            _INI_MaintenanceDate = "20.07.2008"
            _INI_MaintenanceDuration = 1
            _INI_Serial = "@@@@@-@@@@@-@@@@@-@@@@@"

            ' _GroupDelegate was already set to an empty string above; this second assignment
            ' gives the same result.
            _GroupDelegate = String.Empty
            _GroupTemplates = String.Empty

            _licenceFromCICloudPortal = False

            _useOauth = False
            _isCIPVerified = False
            _customerID = String.Empty
            _webCode = String.Empty
            _showOOFUsersInTree = True
            _showStateinGroup = False
            _hourMode = 60

            _bgwWorkersCount = 9
            _wLBActive = False
            _wLBAllowPrivate = False

        Catch ex As Exception
            ' Any exception is only written to the console, and the object is still returned with
            ' whatever fields were set before the failure.
            Console.WriteLine("Error: " & ex.Message)
        End Try

    End Sub

End Class
