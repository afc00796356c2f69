Imports System.Drawing
Imports System.IO
Imports System.Xml
Imports NLog

''' <summary>
''' Converts between encrypted XML and the settings, user and appointment objects. All log output
''' goes to the logger named "clsWebService".
''' </summary>
Module modXMLHelperOoF
    ''' <summary>
    ''' Turns encrypted XML strings into Settings, UserPropertiesInfo and OofUser objects, and turns
    ''' a UserPropertiesInfo back into encrypted XML. Each reader decrypts with
    ''' xmlService_GetXmlFromCryptedString, loads an XmlDocument and accepts only ServiceVersion
    ''' "1.0" or "2.0" on the root. It then copies elements one by one through four private helpers
    ''' that return a string, Boolean, Integer or DateTime, each with a caller-supplied fallback for
    ''' missing nodes. The two settings readers share one element list: one fills a new Settings,
    ''' the other updates the caller's object in place. Besides their target object, both settings
    ''' readers set RColor and SaveOOFState outside the object and change gSettings.GlobalSettings,
    ''' and the date helper adds entries to gSettings.ErrorMessages. xmlService_AppointmentToXml
    ''' writes dates in the dd.MM.yyyy forms the date helper parses and then encrypts with
    ''' xmlService_CreateCryptedString; every public method logs a failure and rethrows it as a
    ''' plain Exception.
    ''' </summary>
    Private Const xmlFormattingExchange As Formatting = Formatting.None
    Private Log As Logger = LogManager.GetLogger("clsWebService")
    ''' <summary>
    ''' Decrypts xmlString, checks ServiceVersion and fills a new Settings object from it. Any
    ''' failure is logged and rethrown as a plain Exception prefixed "Error: ReadMainSettingsFromXml
    ''' - ", which loses the original exception type. Failures include bad decryption, malformed
    ''' XML, a missing ServiceVersion attribute, an unknown version, and short subject entries. A
    ''' missing settings node keeps the value the new Settings object starts with.
    ''' </summary>
    Public Function xmlService_MSGXmlToMainSettings(ByVal xmlString As String) As Settings
        ' Each call builds its own XmlDocument, so parsing state is not shared between calls; only
        ' the objects reached through gSettings and the names written outside the With syntax are
        ' shared.
        Dim xDoc As New XmlDocument
        Dim xNodes As XmlNodeList
        ' Every failure path ends in the outer Catch, which rethrows, so a caller never receives
        ' this initial Nothing; a returned object has always passed the version check.
        Dim MainSettings As Settings = Nothing
        Dim ServiceVersion As String

        Try

            ' Decryption runs before parsing and replaces xmlString with the plain XML text; an
            ' exception from it skips LoadXml and is wrapped by the outer Catch like any parse
            ' error.
            xmlString = xmlService_GetXmlFromCryptedString(xmlString)



            ' Malformed text makes LoadXml throw, and the outer Catch turns that into the prefixed
            ' plain Exception; no Settings object escapes in that case.
            xDoc.LoadXml(xmlString)

            ' The object is created only after the XML parsed. Every read below passes the current
            ' property as its fallback, so a missing element leaves whatever value the Settings
            ' constructor set.
            MainSettings = New Settings

            ' A missing attribute makes SelectSingleNode return Nothing, so .Value throws and the
            ' whole load fails.
            ServiceVersion = xDoc.SelectSingleNode("/torrilorSettings/@ServiceVersion").Value

            ' Only "1.0" and "2.0" are accepted; any other version throws in the Else branch.
            If ServiceVersion = "1.0" Or ServiceVersion = "2.0" Then
                ' Inside this block a leading dot addresses MainSettings; the few names written
                ' without a dot, such as RColor and SaveOOFState, are resolved outside the object.
                With MainSettings

                    Dim pass As String

                    ' One CryptEncrypt instance serves the three password fields read in this
                    ' block: Adminpass, Password and MailPass.
                    Dim Passcrypt As New CryptEncrypt

                    'Password Crypt
                    pass = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/Adminpass", "")
                    ' Adminpass is read with "" as its fallback. A missing node therefore stores
                    ' PassWord_EnCrypt("") instead of keeping the current value. Password and
                    ' MailPass follow the same rule.
                    .AdminPass = Passcrypt.PassWord_EnCrypt(pass)
                    ' The read helpers catch XPath errors themselves and return the fallback. A
                    ' Try like this one therefore matters only for an exception that still escapes
                    ' the helper call or the property assignment; such an exception is swallowed
                    ' and the field keeps its current value.
                    Try
                        .LicenceFromCICloudPortal = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/LicenceFromCICloudPortal", .LicenceFromCICloudPortal)
                    Catch ex As Exception
                    End Try
                    Try
                        ' The element name is useOauth with a lower-case u; XPath matching is
                        ' case-sensitive, so an element spelled useOAuth or UseOauth counts as
                        ' missing and keeps the current value.
                        .UseOauth = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/useOauth", .UseOauth)
                    Catch ex As Exception
                    End Try
                    Try
                        .IsCIPVerified = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/isCIPVerified", .IsCIPVerified)
                    Catch ex As Exception
                    End Try
                    Try
                        ' customerID and webCode are read as raw strings without trimming or
                        ' validation; an empty element gives an empty string, not the current
                        ' value.
                        .CustomerID = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/customerID", .CustomerID)
                    Catch ex As Exception
                    End Try
                    Try
                        .WebCode = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/webCode", .WebCode)
                    Catch ex As Exception
                    End Try

                    Try
                        ' HourMode goes through the int helper, so text that CInt rejects, such as
                        ' "24h", stores 0 rather than the current value, and nothing here replaces
                        ' that 0.
                        .HourMode = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/HourMode", .HourMode)
                    Catch ex As Exception
                    End Try

                    ' Reads without their own Try pass any exception that escapes the helper to
                    ' the outer Catch, which abandons the whole load; only the wrapped reads can
                    ' fail alone.
                    .Name = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/Name", .Name)
                    .EMail = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/EMail", .EMail)

                    ' Through the bool helper an empty AllowTimeline element stores False, while a
                    ' missing one keeps the current value, so the two cases give different
                    ' results.
                    .AllowTimeLine = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowTimeline", .AllowTimeLine)
                    .SubjectOnlyFromList = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/SubjectOnlyFromList", .SubjectOnlyFromList)

                    ' String values are stored exactly as InnerText returns them, with any leading
                    ' or trailing spaces inside the element kept.
                    .ExchangeServer = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/ExchangeServer", .ExchangeServer)


                    ' The XML element is ExchangeUser but the property is User; when renaming
                    ' either side, search by the element name as well as the property.
                    .User = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/ExchangeUser", .User)

                    ' The text read from XML passes through PassWord_EnCrypt before it is stored,
                    ' so the property holds that method's output rather than the XML text, just as
                    ' for Adminpass above.
                    .Password = Passcrypt.PassWord_EnCrypt(xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/Password", ""))


                    .Domain = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/Domain", .Domain)
                    ' The element useEx2010SSL feeds the property UseSSL2010; the names differ in
                    ' word order, so both must be changed together.
                    .UseSSL2010 = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/useEx2010SSL", .UseSSL2010)
                    .HideCategoryMail = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/HideCategoryMail", .HideCategoryMail)
                    .AllowDelegateAccess = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowDelegateAccess", .AllowDelegateAccess)
                    ' GroupDelegate and the DelegateConfig read after it are stored as plain text;
                    ' no structure inside them is checked here.
                    .GroupDelegate = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/GroupDelegate", .GroupDelegate)
                    Try
                        .GroupTemplates = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/GroupTemplates", .GroupTemplates)
                    Catch ex As Exception
                    End Try
                    .DelegateConfig = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/DelegateConfig", .DelegateConfig)
                    ' ForwardOverADOnly, ForwardInRuleAsAttachent and DeleteADForwardingToo are
                    ' independent flags; nothing here checks combinations of them.
                    .ForwardOverADOnly = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/ForwardOverADOnly", .ForwardOverADOnly)
                    .ForwardInRuleAsAttachent = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/ForwardInRuleAsAttachent", .ForwardInRuleAsAttachent)
                    .DeleteADForwardingToo = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/DeleteADForwardingToo", .DeleteADForwardingToo)
                    .AutoSyncAd2Contact = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AutoSyncAd2Contact", .AutoSyncAd2Contact)
                    ' AD2ContactLastSyncDate stays a string. Unlike the appointment reader, no
                    ' date parsing or zero-date handling is applied, so any text is accepted.
                    .AD2ContactLastSyncDate = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/AD2ContactLastSyncDate", .AD2ContactLastSyncDate)
                    Try
                        .allowAccessToFAUser = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowAccessToFAUser", .allowAccessToFAUser)
                    Catch ex As Exception
                    End Try
                    Try
                        ' The element is AllowUserDelegate while the property is
                        ' allowAccessToDelegate, so the two names must be kept in step by hand.
                        .allowAccessToDelegate = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowUserDelegate", .allowAccessToDelegate)
                    Catch ex As Exception

                    End Try
                    Try
                        .AllowAdminViewInUserdialog = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowAdminViewInUserdialog", .AllowAdminViewInUserdialog)
                    Catch ex As Exception
                    End Try
                    Try
                        .ShowOOFUsersInTree = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/ShowOOFUsersInTree", .ShowOOFUsersInTree)
                    Catch ex As Exception
                    End Try
                    Try
                        .ShowStateinGroup = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/ShowStateinGroup", .ShowStateinGroup)
                    Catch ex As Exception
                    End Try
                    Try
                        .showMeButton = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/showMeButton", .showMeButton)
                    Catch ex As Exception
                    End Try

                    Try
                        .RequiredColor = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/RequiredColor", .RequiredColor)
                        ' RequiredColor holds a signed 32-bit ARGB value as text; for example
                        ' "-16777216" gives opaque black. If CInt rejects the text, RColor keeps
                        ' its old value even though RequiredColor already holds the new text.
                        RColor = Color.FromArgb(CInt(.RequiredColor))
                    Catch ex As Exception
                    End Try

                    Try
                        ' ClpAdmin and ClpUser are each wrapped in their own Try, so a failure in
                        ' one does not affect the other.
                        .ClpAdmin = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/ClpAdmin", .ClpAdmin)
                    Catch ex As Exception
                    End Try

                    Try
                        .ClpUser = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/ClpUser", .ClpUser)
                    Catch ex As Exception
                    End Try

                    Try
                        ' The fallback here is String.Empty, not the current value, so a missing
                        ' MoreDomains node clears the setting.
                        .MoreDomains = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/MoreDomains", String.Empty)
                    Catch ex As Exception
                    End Try

                    ' NoReadOnStartup, UserDialogNCP and GALDisplay are read without a Try, so an
                    ' exception escaping any of these reads ends the load.
                    .NoReadOnStartup = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/NoReadOnStartup", .NoReadOnStartup)
                    .UserDialogNCP = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/UserDialogNCP", .UserDialogNCP)
                    .GALDisplay = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/GALDisplay", .GALDisplay)

                    Try
                        ' The three GroupADFilter fields are read one by one, each in its own Try,
                        ' so one failing filter leaves the other two updated.
                        .GroupADFilter1 = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/GroupADFilter1", .GroupADFilter1)
                    Catch ex As Exception
                    End Try
                    Try
                        .GroupADFilter2 = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/GroupADFilter2", .GroupADFilter2)
                    Catch ex As Exception
                    End Try
                    Try
                        .GroupADFilter3 = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/GroupADFilter3", .GroupADFilter3)
                    Catch ex As Exception
                    End Try

                    ' The element is ExServerversion, with a lower-case v, and feeds
                    ' ExchangeSrvVersion; any non-empty text is kept as it is, and only an empty
                    ' result is replaced on the next line.
                    .ExchangeSrvVersion = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/ExServerversion", .ExchangeSrvVersion)
                    ' This also covers a missing node when the current value is empty.
                    If .ExchangeSrvVersion = "" Then .ExchangeSrvVersion = "2010"


                    ' The INI_ properties come from elements without that prefix: Username,
                    ' Quantity, MDate, Maintenance and Serial.
                    .INI_Username = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/Username", .INI_Username)
                    .INI_Quantity = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/Quantity", .INI_Quantity)
                    ' The int helper returns 0 for unparsable text. An explicit 0, bad text, and a
                    ' missing node with a current value of 0 therefore all end as 10.
                    ' MaintenanceDuration applies the same rule with 1 as its value.
                    If .INI_Quantity = 0 Then .INI_Quantity = 10
                    ' MDate is kept as text and does not pass through the date helper, so forms
                    ' such as 04.03.2020 or 3/4/2020 are stored unchanged.
                    .INI_MaintenanceDate = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/MDate", .INI_MaintenanceDate)
                    .INI_MaintenanceDuration = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/Maintenance", .INI_MaintenanceDuration)
                    If .INI_MaintenanceDuration = 0 Then .INI_MaintenanceDuration = 1
                    ' Serial is stored as plain text; it is not checked against Username or
                    ' Quantity here.
                    .INI_Serial = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/Serial", .INI_Serial)

                    ' Dayfinder has no replacement for 0, unlike Quantity and MaintenanceDuration
                    ' above, so unparsable text leaves 0 in place.
                    .Dayfinder = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/Dayfinder", .Dayfinder)

                    Try
                        ' The int helper handles its own errors: a missing node keeps the current
                        ' value and unparsable text gives 0. The value set in this Catch, like the
                        ' other Catch defaults below, applies only when the call itself throws.
                        .maxAppointmentDuration = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/maxAppointmentDuration", .maxAppointmentDuration)
                    Catch ex As Exception
                        'defaultwert wichtig daher nicht aus Parameter lesen falls drin
                        .maxAppointmentDuration = 6
                    End Try
                    Try
                        ' The catch values for the three load limits are 10, 11 and 100. A 0
                        ' produced from bad text is kept, since the Catch does not run for it.
                        .maxLoadBevoreMonth = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/maxLoadBevoreMonth", .maxLoadBevoreMonth)
                    Catch ex As Exception
                        .maxLoadBevoreMonth = 10
                    End Try
                    Try
                        .maxLoadAfterMonth = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/maxLoadAfterMonth", .maxLoadAfterMonth)
                    Catch ex As Exception
                        .maxLoadAfterMonth = 11
                    End Try
                    Try
                        .maxLoadBevoreItems = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/maxLoadBevoreItems", .maxLoadBevoreItems)
                    Catch ex As Exception
                        .maxLoadBevoreItems = 100
                    End Try

                    ' StartDayOfWeek and DaysOfWeek are stored as parsed, with no range check; a
                    ' value such as 9 is kept.
                    .StartDayOfWeek = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/StartDayOfWeek", .StartDayOfWeek)
                    .DaysOfWeek = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/DaysOfWeek", .DaysOfWeek)

                    ' SetOnly, SetPublic and SetLocal are read as separate flags; nothing here
                    ' keeps them mutually exclusive, so all three may end up True.
                    .SetOnly = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/SetOnly", .SetOnly)
                    .SetPublic = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/SetPublic", .SetPublic)
                    .SetLocal = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/SetLocal", .SetLocal)

                    ' The element is Multiserver with a lower-case s while the property is
                    ' MultiServer.
                    .MultiServer = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/Multiserver", .MultiServer)
                    ' DFormatStr feeds DateFormatString. The date helper in this module does not
                    ' read it; its accepted forms are fixed in its own code.
                    .DateFormatString = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/DFormatStr", .DateFormatString)
                    ' The element Publicfolder, with a lower-case f, feeds PublicFolder;
                    ' PublicText follows without a Try.
                    .PublicFolder = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/Publicfolder", .PublicFolder)
                    .PublicText = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/PublicText", .PublicText)

                    ' AllowEMailAccessGroup is read even when AllowEMailAccess is False; the flag
                    ' does not gate the group.
                    .AllowEMailAccess = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowEMailAccess", .AllowEMailAccess)
                    .AllowEMailAccessGroup = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/AllowEMailAccessGroup", .AllowEMailAccessGroup)

                    ' Elements with a chk prefix map to properties without it, except
                    ' chkResetOofRules further down, whose property keeps the prefix.
                    .ShowCalendarOptions = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkShowCalendarOptions", .ShowCalendarOptions)
                    Try
                        .AllowRecurrenceApps = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowRecurrenceApps", .AllowRecurrenceApps)
                    Catch ex As Exception
                        .AllowRecurrenceApps = True
                    End Try

                    .SendDelegateReport = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkSendDelegateReport", .SendDelegateReport)
                    .AllowTask = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkAllowTask", .AllowTask)
                    .AllowCalendar = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkAllowCalendar", .AllowCalendar)
                    .ShowADPickerBn = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkShowADPickerBn", .ShowADPickerBn)


                    ' The three selector flags are read independently, so more than one may be
                    ' True.
                    .ShowCNOUSelector = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkShowCNOUSelector", .ShowCNOUSelector)
                    .ShowADGroupSelector = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkShowADGroupSelector", .ShowADGroupSelector)
                    .ShowOUSelector = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkShowOUSelector", .ShowOUSelector)

                    Try
                        ' A parsed BgwWorkersCount of 0 and the catch value 0 look the same to any
                        ' later code.
                        .BgwWorkersCount = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/BgwWorkersCount", .BgwWorkersCount)
                    Catch ex As Exception
                        .BgwWorkersCount = 0
                    End Try

                    Try
                        ' WLBActive and WLBAllowPrivate here are settings-level switches; the
                        ' appointment reader keeps its own WLB fields on UserPropertiesInfo.
                        .WLBActive = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/WLBActive", .WLBActive)
                    Catch ex As Exception
                        .WLBActive = False
                    End Try

                    Try
                        .WLBAllowPrivate = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/WLBAllowPrivate", .WLBAllowPrivate)
                    Catch ex As Exception
                        .WLBAllowPrivate = False
                    End Try

                    Try
                        ' WLBGroup is read even when WLBActive is False.
                        .WLBGroup = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/WLBGroup", .WLBGroup)
                    Catch ex As Exception
                        .WLBGroup = String.Empty
                    End Try


                    ' LowerCaseMail is only stored here; no lower-casing is applied to the mail
                    ' fields this method reads.
                    .LowerCaseMail = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/LowerCaseMail", .LowerCaseMail)
                    .chkResetOofRules = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkResetOofRules", .chkResetOofRules)

                    ' SaveOOFState must be read before the unqualified copy that follows
                    ' HideUserPreview, because that copy takes the value just stored on the
                    ' object.
                    .SaveOOFState = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/SaveOOFState", .SaveOOFState)
                    .HideUserPreview = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/HideUserPreview", .HideUserPreview)
                    ' This unqualified name sits outside the With member syntax. It therefore sets
                    ' the SaveOOFState visible in this module's scope, not the Settings member,
                    ' and copies the value just read into it.
                    SaveOOFState = .SaveOOFState
                    ' TemplateDir is taken as text; no check is made that the directory exists.
                    .TemplateDir = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/TemplateDir", .TemplateDir)


                    Try
                        ' A missing ShutDown element keeps the current value, and an empty one
                        ' stores "", which the check after this Try then replaces.
                        .Shutdown = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/ShutDown", .Shutdown)
                    Catch ex As Exception

                    End Try
                    ' Empty text, and a missing node whose current value is empty, both become
                    ' "Betriebsruhe".
                    If String.IsNullOrEmpty(.Shutdown) Then .Shutdown = "Betriebsruhe"

                    ' MailLogsOverMail is read without a Try, while SendLogJustOnError sits in its
                    ' own; they are separate flags.
                    .MailLogsOverMail = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/MailLogsOverMail", .MailLogsOverMail)
                    Try
                        .SendLogJustOnError = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/SendLogJustOnError", .SendLogJustOnError)
                    Catch ex As Exception
                    End Try
                    ' MailServer and MailUser keep their current values when missing, but MailPass
                    ' below does not; it falls back to "" before encryption.
                    .MailServer = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/MailServer", .MailServer)
                    .MailUser = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/MailUser", .MailUser)

                    Dim passm As String = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/MailPass", "")
                    .MailPass = Passcrypt.PassWord_EnCrypt(passm)

                    ' MailTo, MailFrom and MailSubject are stored as text; no address format is
                    ' checked.
                    .MailTo = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/MailTo", .MailTo)
                    .MailFrom = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/MailFrom", .MailFrom)
                    .MailSubject = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/MailSubject", .MailSubject)

                    ' AllowScheduled and AllowDateTemplate are read without a Try;
                    ' JustSwitchFullDay has one.
                    .AllowScheduled = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowScheduled", .AllowScheduled)

                    .AllowDateTemplate = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowDateTemplate", .AllowDateTemplate)
                    Try
                        .JustSwitchFullDay = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/JustSwitchFullDay", .JustSwitchFullDay)
                    Catch ex As Exception
                    End Try


                    ' PublicFolderIsRessourceMailbox is stored as a flag of its own; PublicFolder
                    ' is not changed by it here.
                    .PublicFolderIsRessourceMailbox = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/PublicFolderIsRessourceMailbox", .PublicFolderIsRessourceMailbox)
                    ' xtensionAttribut holds the attribute number as text. A value like "abc" is
                    ' kept, since nothing here parses it; only an empty value is replaced.
                    .xtensionAttribut = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/xtensionAttribut", .xtensionAttribut)
                    ' The attribute number is stored as a string, with "15" as the fallback when
                    ' it is empty.
                    If String.IsNullOrEmpty(.xtensionAttribut) Then
                        .xtensionAttribut = "15"
                    End If

                    Try
                        ' SwichtAtAdjust goes through the int helper, so unparsable text gives 0
                        ' and a missing node keeps the current value.
                        .SwichtAtAdjust = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/SwichtAtAdjust", .SwichtAtAdjust)
                    Catch ex As Exception
                        .SwichtAtAdjust = 0
                    End Try

                    ' Each entry has the form "Recognition;Subject;Category". An entry with fewer
                    ' than three parts fails at index 1 or 2. There is no local catch for that, so
                    ' it aborts the whole settings load. Parts after the third are ignored.
                    Dim itemCol As List(Of clsSubject) = New List(Of clsSubject)
                    ' SelectNodes returns an empty list when no element matches, so the loop does
                    ' not run and itemCol stays empty, which sends control into the legacy
                    ' fallback.
                    xNodes = xDoc.SelectNodes("/torrilorSettings/DEFSubjects_All_Languages_List/DEFSubjects_All_Languages")
                    For Each node As XmlNode In xNodes
                        Dim si As New clsSubject
                        ' Split keeps empty parts. So "de;;" gives three parts with an empty
                        ' Subject and Category and is accepted, while "de;X" gives only two and
                        ' throws at index 2.
                        Dim DEFSubject() As String = node.InnerText.Split(";"c)
                        si.Recognition = DEFSubject(0)
                        si.Subject = DEFSubject(1)
                        si.Category = DEFSubject(2)
                        itemCol.Add(si)
                    Next

                    ' The new-format list replaces the existing list only when it has entries.
                    ' Otherwise the legacy DE and EN entries below are appended to whatever list
                    ' the Settings object already holds.
                    If itemCol.Count <> 0 Then
                        ' The new list object replaces the property itself; the list the property
                        ' held before is no longer referenced by this Settings object.
                        .DEFSubject_All_Languages = itemCol
                    End If

                    'fallback auf die alten Defsubjects
                    If itemCol.Count = 0 Then

                        'fallback DE
                        Try
                            ' Legacy entries are "Subject" or "Subject;Category" and are tagged
                            ' "de". Entries with more parts are skipped without notice. A failure
                            ' here drops only the DE fallback; the EN fallback still runs.
                            xNodes = xDoc.SelectNodes("/torrilorSettings/DEFSubjects_DE/DEFSubject_DE")
                            ' Entries are appended straight to .DEFSubject_All_Languages as they
                            ' are read, so DE entries come before the EN entries added afterwards.
                            For Each node As XmlNode In xNodes

                                Dim DEFSubject() As String = node.InnerText.Split(";"c)
                                ' An empty element also lands here, since "".Split gives one empty
                                ' part, so it adds a "de" entry with an empty Subject.
                                If DEFSubject.Length = 1 Then
                                    Dim sde = New clsSubject
                                    sde.Recognition = "de"
                                    sde.Subject = DEFSubject(0)
                                    sde.Category = String.Empty
                                    .DEFSubject_All_Languages.Add(sde)
                                ElseIf DEFSubject.Length = 2 Then
                                    Dim sde = New clsSubject
                                    sde.Recognition = "de"
                                    sde.Subject = DEFSubject(0)
                                    sde.Category = DEFSubject(1)
                                    .DEFSubject_All_Languages.Add(sde)
                                End If

                            Next
                        Catch ex As Exception

                        End Try

                        'fallback EN
                        Try
                            ' Same rules as the DE fallback, tagged "en".
                            xNodes = xDoc.SelectNodes("/torrilorSettings/DEFSubjects_EN/DEFSubject_EN")
                            ' EN entries are appended after the DE ones; a failure among them
                            ' keeps the DE entries already added.
                            For Each node As XmlNode In xNodes
                                Dim DEFSubject() As String = node.InnerText.Split(";"c)
                                If DEFSubject.Length = 1 Then
                                    Dim sen = New clsSubject
                                    sen.Recognition = "en"
                                    sen.Subject = DEFSubject(0)
                                    sen.Category = String.Empty
                                    .DEFSubject_All_Languages.Add(sen)
                                ElseIf DEFSubject.Length = 2 Then
                                    Dim sen = New clsSubject
                                    sen.Recognition = "en"
                                    sen.Subject = DEFSubject(0)
                                    sen.Category = DEFSubject(1)
                                    .DEFSubject_All_Languages.Add(sen)

                                End If
                            Next
                        Catch ex As Exception

                        End Try

                    End If

                    ' The count is taken on the list of the object being filled here, and the
                    ' defaults below are added to that list. The blank-Recognition fix below acts on
                    ' gSettings.GlobalSettings.DEFSubject_All_Languages instead. It reaches the
                    ' object filled here only when it is that same instance.
                    If .DEFSubject_All_Languages.Count = 0 Then
                        ' Six defaults are added in this order: three tagged "de", then three
                        ' tagged "en", each with an empty Category.
                        Dim sde1 = New clsSubject
                        sde1.Recognition = "de"
                        sde1.Subject = "Abwesend"
                        sde1.Category = String.Empty
                        .DEFSubject_All_Languages.Add(sde1)

                        Dim sde2 = New clsSubject
                        sde2.Recognition = "de"
                        sde2.Subject = "Schulung"
                        sde2.Category = String.Empty
                        .DEFSubject_All_Languages.Add(sde2)

                        Dim sde3 = New clsSubject
                        sde3.Recognition = "de"
                        sde3.Subject = "Urlaub"
                        sde3.Category = String.Empty
                        .DEFSubject_All_Languages.Add(sde3)

                        Dim sen1 = New clsSubject
                        sen1.Recognition = "en"
                        sen1.Subject = "Out of office"
                        sen1.Category = String.Empty
                        .DEFSubject_All_Languages.Add(sen1)

                        Dim sen2 = New clsSubject
                        sen2.Recognition = "en"
                        sen2.Subject = "On course"
                        sen2.Category = String.Empty
                        .DEFSubject_All_Languages.Add(sen2)

                        Dim sen3 = New clsSubject
                        sen3.Recognition = "en"
                        sen3.Subject = "On Holiday"
                        sen3.Category = String.Empty
                        .DEFSubject_All_Languages.Add(sen3)

                    End If

                    ' Entries with an empty Recognition are treated as German.
                    For ic As Integer = 0 To gSettings.GlobalSettings.DEFSubject_All_Languages.Count - 1
                        ' VB string equality treats Nothing as equal to "", so an entry whose
                        ' Recognition is Nothing is also set to "de". For example, in a list of
                        ' three with a blank middle entry, only that entry is changed.
                        If gSettings.GlobalSettings.DEFSubject_All_Languages(ic).Recognition = "" Then
                            gSettings.GlobalSettings.DEFSubject_All_Languages(ic).Recognition = "de"
                        End If

                    Next

                    'old defsubject
                    xNodes = xDoc.SelectNodes("/torrilorSettings/DEFSubjects/DEFSubject")

                    ' Legacy DEFSubjects entries use the same three-part format, and fewer than
                    ' three parts aborts the load just as above. Empty entries are skipped. An
                    ' entry equal in Category, Recognition and Subject to one already in
                    ' .DEFSubject is not added again, so loading the same XML twice adds nothing.
                    For Each node As XmlNode In xNodes

                        Dim si As New clsSubject
                        ' An empty element gives "" and is skipped without error; any other text
                        ' must contain at least two semicolons.
                        Dim str As String = node.InnerText
                        If Not String.IsNullOrEmpty(str) Then
                            Dim DEFSubject() = str.Split(New Char() {";"c})

                            si.Recognition = DEFSubject(0)
                            si.Subject = DEFSubject(1)
                            si.Category = DEFSubject(2)

                            Try
                                ' Find returns Nothing when no entry matches all three fields, so
                                ' "de;X;A" next to an existing "de;X;B" is added as a separate
                                ' entry.
                                If .DEFSubject.Find(Function(x As clsSubject) (x.Category = si.Category) _
                                        AndAlso (x.Recognition = si.Recognition) _
                                        AndAlso (x.Subject = si.Subject)) Is Nothing Then
                                    .DEFSubject.Add(si)
                                End If
                            Catch ex As Exception
                                ' If the lookup itself throws, the entry is added without the
                                ' duplicate check.
                                .DEFSubject.Add(si)
                            End Try
                        End If

                    Next

                End With

            Else
                Dim strError As String = "Error: ReadMainSettingsFromXml - Service Version unknown"
                Log.Debug(strError)
                Throw New Exception(strError)
            End If


        Catch ex As Exception
            ' The unknown-version case also passes through here. It is therefore logged at Debug
            ' and then at Error, and its rethrown message carries the prefix twice: "Error:
            ' ReadMainSettingsFromXml - Error: ReadMainSettingsFromXml - Service Version unknown".
            Log.Error("ReadMainSettingsFromXml - " & ex.Message.ToString)
            ' Only the message text survives; the new Exception has no inner exception, so the
            ' stack trace of the original failure does not reach the caller.
            Throw New Exception("Error: ReadMainSettingsFromXml - " & ex.Message.ToString)
        End Try

        ' Reached only when the whole Try completed, so the returned object has every readable
        ' field applied.
        Return MainSettings

    End Function
    ''' <summary>
    ''' Uses the same reading rules as xmlService_MSGXmlToMainSettings, but writes into the passed
    ''' cSettings. A missing node therefore keeps that object's current value. Fields are assigned
    ''' in order, so a failure partway through rethrows with cSettings already partly updated.
    ''' </summary>
    Public Function xmlService_XmlToMainSettings(ByVal xmlString As String, ByVal cSettings As Settings) As Boolean
        ' rValue is set to True only after the Try completes, and every failure rethrows, so the
        ' function returns True or throws; it never returns False.
        Dim rValue As Boolean
        Dim xDoc As New XmlDocument
        Dim xNodes As XmlNodeList
        Dim ServiceVersion As String
        Try

            ' As in the other readers, the caller passes the encrypted text, and decryption
            ' happens here before parsing.
            xmlString = xmlService_GetXmlFromCryptedString(xmlString)


            ' Parse errors are rethrown with the same ReadMainSettingsFromXml prefix as the first
            ' reader, so log lines do not show which of the two readers ran.
            xDoc.LoadXml(xmlString)
            ' As above, a missing ServiceVersion attribute throws here.
            ServiceVersion = xDoc.SelectSingleNode("/torrilorSettings/@ServiceVersion").Value

            If ServiceVersion = "1.0" Or ServiceVersion = "2.0" Then
                ' cSettings is a reference, so every assignment below changes the caller's object
                ' directly. If cSettings is Nothing, the first member access throws and the outer
                ' Catch rethrows it.
                With cSettings
                    'New code for password crypto
                    Dim pass As String

                    Dim passcrypt As New CryptEncrypt

                    'Password Crypt
                    pass = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/Adminpass", "")
                    ' As above, a missing Adminpass, Password or MailPass node stores
                    ' PassWord_EnCrypt("").
                    .AdminPass = passcrypt.PassWord_EnCrypt(pass)

                    Try
                        .LicenceFromCICloudPortal = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/LicenceFromCICloudPortal", .LicenceFromCICloudPortal)
                    Catch ex As Exception
                    End Try
                    Try
                        .UseOauth = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/useOauth", .UseOauth)
                    Catch ex As Exception
                    End Try
                    Try
                        .IsCIPVerified = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/isCIPVerified", .IsCIPVerified)
                    Catch ex As Exception
                    End Try
                    Try
                        .CustomerID = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/customerID", .CustomerID)
                    Catch ex As Exception
                    End Try
                    Try
                        .WebCode = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/webCode", .WebCode)
                    Catch ex As Exception
                    End Try
                    Try
                        ' As in the first reader, HourMode text that CInt rejects stores 0.
                        .HourMode = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/HourMode", .HourMode)
                    Catch ex As Exception
                    End Try
                    .Name = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/Name", .Name)
                    .EMail = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/EMail", .EMail)
                    .AllowTimeLine = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowTimeline", .AllowTimeLine)
                    .SubjectOnlyFromList = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/SubjectOnlyFromList", .SubjectOnlyFromList)
                    .ExchangeServer = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/ExchangeServer", .ExchangeServer)
                    ' Written as cSettings.User instead of .User; both forms address the same
                    ' object inside this With block.
                    cSettings.User = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/ExchangeUser", .User)
                    ' Password keeps no current value on a missing node: "" is encrypted and
                    ' stored, as for Adminpass.
                    cSettings.Password = passcrypt.PassWord_EnCrypt(xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/Password", ""))
                    .Domain = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/Domain", .Domain)
                    .UseSSL2010 = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/useEx2010SSL", .UseSSL2010)
                    .HideCategoryMail = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/HideCategoryMail", .HideCategoryMail)
                    .AllowDelegateAccess = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowDelegateAccess", .AllowDelegateAccess)
                    .GroupDelegate = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/GroupDelegate", .GroupDelegate)
                    Try
                        .GroupTemplates = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/GroupTemplates", .GroupTemplates)
                    Catch ex As Exception
                    End Try
                    .DelegateConfig = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/DelegateConfig", .DelegateConfig)
                    .ForwardOverADOnly = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/ForwardOverADOnly", .ForwardOverADOnly)
                    .ForwardInRuleAsAttachent = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/ForwardInRuleAsAttachent", .ForwardInRuleAsAttachent)
                    .DeleteADForwardingToo = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/DeleteADForwardingToo", .DeleteADForwardingToo)
                    .AutoSyncAd2Contact = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AutoSyncAd2Contact", .AutoSyncAd2Contact)
                    .AD2ContactLastSyncDate = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/AD2ContactLastSyncDate", .AD2ContactLastSyncDate)
                    Try
                        .allowAccessToFAUser = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowAccessToFAUser", .allowAccessToFAUser)
                    Catch ex As Exception
                    End Try
                    Try
                        .allowAccessToDelegate = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowUserDelegate", .allowAccessToDelegate)
                    Catch ex As Exception

                    End Try
                    Try
                        .AllowAdminViewInUserdialog = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowAdminViewInUserdialog", .AllowAdminViewInUserdialog)
                    Catch ex As Exception
                    End Try
                    Try
                        .ShowOOFUsersInTree = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/ShowOOFUsersInTree", .ShowOOFUsersInTree)
                    Catch ex As Exception
                    End Try
                    Try
                        .ShowStateinGroup = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/ShowStateinGroup", .ShowStateinGroup)
                    Catch ex As Exception
                    End Try
                    Try
                        .showMeButton = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/showMeButton", .showMeButton)
                    Catch ex As Exception
                    End Try
                    Try
                        .RequiredColor = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/RequiredColor", .RequiredColor)
                        ' RColor changes only when CInt accepts the text; RequiredColor is
                        ' assigned either way.
                        RColor = Color.FromArgb(CInt(.RequiredColor))
                    Catch ex As Exception
                    End Try

                    Try
                        .ClpAdmin = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/ClpAdmin", .ClpAdmin)
                    Catch ex As Exception
                    End Try

                    Try
                        .ClpUser = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/ClpUser", .ClpUser)
                    Catch ex As Exception
                    End Try

                    Try
                        ' A missing MoreDomains node clears the current value.
                        .MoreDomains = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/MoreDomains", String.Empty)
                    Catch ex As Exception
                    End Try

                    .NoReadOnStartup = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/NoReadOnStartup", .NoReadOnStartup)
                    .UserDialogNCP = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/UserDialogNCP", .UserDialogNCP)
                    .GALDisplay = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/GALDisplay", .GALDisplay)
                    Try
                        .GroupADFilter1 = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/GroupADFilter1", .GroupADFilter1)
                    Catch ex As Exception
                    End Try
                    Try
                        .GroupADFilter2 = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/GroupADFilter2", .GroupADFilter2)
                    Catch ex As Exception
                    End Try
                    Try
                        .GroupADFilter3 = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/GroupADFilter3", .GroupADFilter3)
                    Catch ex As Exception
                    End Try
                    ' Any empty ExServerversion result, including a missing node with an empty
                    ' current value, becomes "2010" on the next line.
                    .ExchangeSrvVersion = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/ExServerversion", .ExchangeSrvVersion)
                    If .ExchangeSrvVersion = "" Then .ExchangeSrvVersion = "2010"

                    .INI_Username = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/Username", .INI_Username)
                    .INI_Quantity = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/Quantity", .INI_Quantity)
                    ' Unparsable text, an explicit 0, or a missing node with a current value of 0
                    ' ends as 10. MaintenanceDuration uses 1 the same way.
                    If .INI_Quantity = 0 Then .INI_Quantity = 10
                    .INI_MaintenanceDate = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/MDate", .INI_MaintenanceDate)
                    .INI_MaintenanceDuration = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/Maintenance", .INI_MaintenanceDuration)
                    If .INI_MaintenanceDuration = 0 Then .INI_MaintenanceDuration = 1
                    .INI_Serial = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/Serial", .INI_Serial)
                    ' Dayfinder keeps an unparsable 0 here too, since it has no replacement rule.
                    .Dayfinder = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/Dayfinder", .Dayfinder)
                    Try
                        ' The value 6 is set only if the call throws. A missing node keeps the
                        ' current value and unparsable text gives 0.
                        .maxAppointmentDuration = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/maxAppointmentDuration", .maxAppointmentDuration)
                    Catch ex As Exception
                        .maxAppointmentDuration = 6
                    End Try

                    Try
                        .maxLoadBevoreMonth = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/maxLoadBevoreMonth", .maxLoadBevoreMonth)
                    Catch ex As Exception
                        .maxLoadBevoreMonth = 10
                    End Try
                    Try
                        .maxLoadAfterMonth = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/maxLoadAfterMonth", .maxLoadAfterMonth)
                    Catch ex As Exception
                        .maxLoadAfterMonth = 11
                    End Try
                    Try
                        .maxLoadBevoreItems = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/maxLoadBevoreItems", .maxLoadBevoreItems)
                    Catch ex As Exception
                        .maxLoadBevoreItems = 100
                    End Try
                    .StartDayOfWeek = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/StartDayOfWeek", .StartDayOfWeek)
                    .DaysOfWeek = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/DaysOfWeek", .DaysOfWeek)

                    .SetOnly = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/SetOnly", .SetOnly)
                    .SetPublic = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/SetPublic", .SetPublic)
                    .SetLocal = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/SetLocal", .SetLocal)

                    ' The element Multiserver feeds MultiServer here as well; the case of the
                    ' letter s matters to XPath.
                    .MultiServer = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/Multiserver", .MultiServer)
                    .DateFormatString = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/DFormatStr", .DateFormatString)
                    .PublicFolder = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/Publicfolder", .PublicFolder)
                    .PublicText = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/PublicText", .PublicText)
                    .AllowEMailAccess = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowEMailAccess", .AllowEMailAccess)
                    .AllowEMailAccessGroup = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/AllowEMailAccessGroup", .AllowEMailAccessGroup)
                    .ShowCalendarOptions = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkShowCalendarOptions", .ShowCalendarOptions)
                    Try
                        .AllowRecurrenceApps = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowRecurrenceApps", .AllowRecurrenceApps)
                    Catch ex As Exception
                        .AllowRecurrenceApps = True
                    End Try
                    .SendDelegateReport = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkSendDelegateReport", .SendDelegateReport)
                    .AllowTask = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkAllowTask", .AllowTask)
                    .AllowCalendar = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkAllowCalendar", .AllowCalendar)
                    .ShowADPickerBn = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkShowADPickerBn", .ShowADPickerBn)
                    .ShowCNOUSelector = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkShowCNOUSelector", .ShowCNOUSelector)
                    .ShowADGroupSelector = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkShowADGroupSelector", .ShowADGroupSelector)
                    .ShowOUSelector = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkShowOUSelector", .ShowOUSelector)
                    Try
                        .BgwWorkersCount = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/BgwWorkersCount", .BgwWorkersCount)
                    Catch ex As Exception
                        .BgwWorkersCount = 0
                    End Try
                    Try
                        .WLBActive = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/WLBActive", .WLBActive)
                    Catch ex As Exception
                        .WLBActive = False
                    End Try

                    Try
                        .WLBAllowPrivate = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/WLBAllowPrivate", .WLBAllowPrivate)
                    Catch ex As Exception
                        .WLBAllowPrivate = False
                    End Try

                    Try
                        .WLBGroup = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/WLBGroup", .WLBGroup)
                    Catch ex As Exception
                        .WLBGroup = String.Empty
                    End Try

                    .LowerCaseMail = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/LowerCaseMail", .LowerCaseMail)
                    .chkResetOofRules = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/chkResetOofRules", .chkResetOofRules)
                    ' SaveOOFState is stored on cSettings first; the unqualified copy after
                    ' HideUserPreview then takes that value.
                    .SaveOOFState = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/SaveOOFState", .SaveOOFState)
                    .HideUserPreview = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/HideUserPreview", .HideUserPreview)
                    ' Sets the SaveOOFState in module scope, not the cSettings member.
                    SaveOOFState = .SaveOOFState
                    .TemplateDir = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/TemplateDir", .TemplateDir)
                    Try
                        .Shutdown = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/ShutDown", .Shutdown)
                    Catch ex As Exception
                    End Try

                    ' Empty ShutDown text, or a missing node with an empty current value, is
                    ' replaced by the fixed text.
                    If String.IsNullOrEmpty(.Shutdown) Then
                        .Shutdown = "Betriebsruhe"
                    End If
                    .MailLogsOverMail = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/MailLogsOverMail", .MailLogsOverMail)
                    Try
                        .SendLogJustOnError = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/SendLogJustOnError", .SendLogJustOnError)
                    Catch ex As Exception
                    End Try

                    .MailServer = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/MailServer", .MailServer)
                    .MailUser = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/MailUser", .MailUser)
                    Dim passm As String = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/MailPass", "")
                    ' A missing MailPass element stores the encrypted form of "", replacing the
                    ' caller's previous MailPass.
                    .MailPass = passcrypt.PassWord_EnCrypt(passm)
                    .MailTo = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/MailTo", .MailTo)
                    .MailFrom = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/MailFrom", .MailFrom)
                    .MailSubject = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/MailSubject", .MailSubject)
                    .AllowScheduled = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowScheduled", .AllowScheduled)
                    .AllowDateTemplate = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/AllowDateTemplate", .AllowDateTemplate)
                    Try
                        .JustSwitchFullDay = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/JustSwitchFullDay", .JustSwitchFullDay)
                    Catch ex As Exception
                    End Try

                    .PublicFolderIsRessourceMailbox = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorSettings/PublicFolderIsRessourceMailbox", .PublicFolderIsRessourceMailbox)
                    .xtensionAttribut = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorSettings/xtensionAttribut", .xtensionAttribut)
                    If String.IsNullOrEmpty(.xtensionAttribut) Then
                        .xtensionAttribut = "15"
                    End If

                    Try
                        .SwichtAtAdjust = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorSettings/SwichtAtAdjust", .SwichtAtAdjust)
                    Catch ex As Exception
                        .SwichtAtAdjust = 0
                    End Try


                    ' Entries are "Recognition;Subject;Category", and fewer than three parts
                    ' aborts the load. Legacy DE and EN entries replace the existing list only
                    ' when this list is empty and they yield entries.
                    Dim itemCol As List(Of clsSubject) = New List(Of clsSubject)
                    ' itemCol is a new list for each call, and this loop adds only entries that
                    ' split into at least three parts.
                    xNodes = xDoc.SelectNodes("/torrilorSettings/DEFSubjects_All_Languages_List/DEFSubjects_All_Languages")
                    For Each node As XmlNode In xNodes
                        Dim si As New clsSubject
                        Dim DEFSubject() As String = node.InnerText.Split(";"c)
                        si.Recognition = DEFSubject(0)
                        si.Subject = DEFSubject(1)
                        si.Category = DEFSubject(2)
                        itemCol.Add(si)
                    Next

                    ' When the new-format list has entries, it replaces cSettings' list by
                    ' reference and the legacy branch is skipped.
                    If itemCol.Count <> 0 Then
                        .DEFSubject_All_Languages = itemCol
                    End If

                    'fallback auf die alten Defsubjects
                    If itemCol.Count = 0 Then

                        'fallback DE
                        Try
                            ' Unlike the first reader, legacy entries are collected into itemCol
                            ' rather than appended to cSettings' list directly.
                            xNodes = xDoc.SelectNodes("/torrilorSettings/DEFSubjects_DE/DEFSubject_DE")
                            For Each node As XmlNode In xNodes

                                Dim DEFSubject() As String = node.InnerText.Split(";"c)
                                If DEFSubject.Length = 1 Then
                                    Dim sde = New clsSubject
                                    sde.Recognition = "de"
                                    sde.Subject = DEFSubject(0)
                                    sde.Category = String.Empty
                                    itemCol.Add(sde)
                                ElseIf DEFSubject.Length = 2 Then
                                    Dim sde = New clsSubject
                                    sde.Recognition = "de"
                                    sde.Subject = DEFSubject(0)
                                    sde.Category = DEFSubject(1)
                                    itemCol.Add(sde)
                                End If

                            Next
                        Catch ex As Exception

                        End Try

                        'fallback EN
                        Try
                            xNodes = xDoc.SelectNodes("/torrilorSettings/DEFSubjects_EN/DEFSubject_EN")
                            For Each node As XmlNode In xNodes
                                Dim DEFSubject() As String = node.InnerText.Split(";"c)
                                If DEFSubject.Length = 1 Then
                                    Dim sen = New clsSubject
                                    sen.Recognition = "en"
                                    sen.Subject = DEFSubject(0)
                                    sen.Category = String.Empty
                                    itemCol.Add(sen)
                                ElseIf DEFSubject.Length = 2 Then
                                    Dim sen = New clsSubject
                                    sen.Recognition = "en"
                                    sen.Subject = DEFSubject(0)
                                    sen.Category = DEFSubject(1)
                                    itemCol.Add(sen)

                                End If
                            Next
                        Catch ex As Exception

                        End Try

                        If itemCol.Count <> 0 Then .DEFSubject_All_Languages = itemCol

                    End If

                    ' The defaults and the blank-Recognition fix act on gSettings.GlobalSettings,
                    ' not on cSettings, unless the two are the same instance.
                    If .DEFSubject_All_Languages.Count = 0 Then
                        ' The emptiness test reads cSettings, but the additions go to the global
                        ' list. When the two are different objects, cSettings stays empty and each
                        ' such call adds six more entries to the global list.
                        Dim sde1 = New clsSubject
                        sde1.Recognition = "de"
                        sde1.Subject = "Abwesend"
                        sde1.Category = String.Empty
                        gSettings.GlobalSettings.DEFSubject_All_Languages.Add(sde1)

                        Dim sde2 = New clsSubject
                        sde2.Recognition = "de"
                        sde2.Subject = "Schulung"
                        sde2.Category = String.Empty
                        gSettings.GlobalSettings.DEFSubject_All_Languages.Add(sde2)

                        Dim sde3 = New clsSubject
                        sde3.Recognition = "de"
                        sde3.Subject = "Urlaub"
                        sde3.Category = String.Empty
                        gSettings.GlobalSettings.DEFSubject_All_Languages.Add(sde3)

                        Dim sen1 = New clsSubject
                        sen1.Recognition = "en"
                        sen1.Subject = "Out of office"
                        sen1.Category = String.Empty
                        gSettings.GlobalSettings.DEFSubject_All_Languages.Add(sen1)

                        Dim sen2 = New clsSubject
                        sen2.Recognition = "en"
                        sen2.Subject = "On course"
                        sen2.Category = String.Empty
                        gSettings.GlobalSettings.DEFSubject_All_Languages.Add(sen2)

                        Dim sen3 = New clsSubject
                        sen3.Recognition = "en"
                        sen3.Subject = "On Holiday"
                        sen3.Category = String.Empty
                        gSettings.GlobalSettings.DEFSubject_All_Languages.Add(sen3)

                    End If

                    ' This pass covers the global list only; blank Recognition values in
                    ' cSettings' own list stay blank unless it is the same list.
                    For ic As Integer = 0 To gSettings.GlobalSettings.DEFSubject_All_Languages.Count - 1
                        If gSettings.GlobalSettings.DEFSubject_All_Languages(ic).Recognition = "" Then
                            gSettings.GlobalSettings.DEFSubject_All_Languages(ic).Recognition = "de"
                        End If

                    Next

                    'old defsubject
                    xNodes = xDoc.SelectNodes("/torrilorSettings/DEFSubjects/DEFSubject")

                    ' Empty entries and exact duplicates already in .DEFSubject are skipped.
                    For Each node As XmlNode In xNodes

                        Dim si As New clsSubject
                        Dim str As String = node.InnerText
                        If Not String.IsNullOrEmpty(str) Then
                            Dim DEFSubject() = str.Split(New Char() {";"c})

                            si.Recognition = DEFSubject(0)
                            si.Subject = DEFSubject(1)
                            si.Category = DEFSubject(2)

                            Try
                                ' The duplicate test compares against cSettings' existing
                                ' .DEFSubject, so calling this twice with the same XML adds
                                ' nothing the second time.
                                If .DEFSubject.Find(Function(x As clsSubject) (x.Category = si.Category) _
                                        AndAlso (x.Recognition = si.Recognition) _
                                        AndAlso (x.Subject = si.Subject)) Is Nothing Then
                                    .DEFSubject.Add(si)
                                End If
                            Catch ex As Exception
                                .DEFSubject.Add(si)
                            End Try
                        End If

                    Next

                End With

            Else
                ' This message reuses the ReadMainSettingsFromXml name, so both settings readers
                ' produce identical error text.
                Dim strError As String = "Error: ReadMainSettingsFromXml - Service Version unknown"
                Log.Debug(strError)
                Throw New Exception(strError)
            End If

        Catch ex As Exception
            Log.Error("ReadMainSettingsFromXml - " & ex.Message.ToString)
            ' As in the first reader, the unknown-version message ends up carrying its prefix
            ' twice.
            Throw New Exception("Error: ReadMainSettingsFromXml - " & ex.Message.ToString)
        End Try
        rValue = True
        Return rValue
    End Function

    ''' <summary>
    ''' Builds a UserPropertiesInfo from encrypted appointment XML whose root is torrilorAppointment.
    ''' Failures are logged and rethrown as a plain Exception that carries only the message.
    ''' </summary>
    Public Function xmlService_XmlToAppointment(ByVal xmlString As String) As UserPropertiesInfo
        ' Created before the Try, so every fallback below is the value a new UserPropertiesInfo
        ' starts with; the object is returned only when no exception occurs.
        Dim MyAppointment As New UserPropertiesInfo
        Dim xDoc As New XmlDocument
        Dim ServiceVersion As String

        Try

            xmlString = xmlService_GetXmlFromCryptedString(xmlString)

            xDoc.LoadXml(xmlString)
            ' A missing ServiceVersion attribute makes SelectSingleNode return Nothing and .Value
            ' throws; the Catch turns that into an exception carrying only its message.
            ServiceVersion = xDoc.SelectSingleNode("/torrilorAppointment/@ServiceVersion").Value

            ' Only "1.0" and "2.0" pass; xmlService_AppointmentToXml writes "1.0", so its output
            ' passes this check.
            If ServiceVersion = "1.0" Or ServiceVersion = "2.0" Then

                With MyAppointment

                    ' XPath steps are case-sensitive, so SAMAccountName must match the element
                    ' name the writer emits exactly.
                    .SAMAccountName = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorAppointment/SAMAccountName", .SAMAccountName)

                    ' From and To go through the date helper. A zero date comes back as
                    ' 01.01.1980, and unreadable text keeps the value a new UserPropertiesInfo
                    ' starts with.
                    .From = xmlService_ReadXmlSingleNodeInnerTextRDateTime(xDoc, "/torrilorAppointment/From", .From)
                    ' The writer emits From and To as dd.MM.yyyy, so a written 04.03.2020 reads
                    ' back as 4 March 2020 at midnight.
                    .To = xmlService_ReadXmlSingleNodeInnerTextRDateTime(xDoc, "/torrilorAppointment/To", .To)
                    .UserTimezone = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorAppointment/UserTimezone", .UserTimezone)
                    .Forward = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorAppointment/Forward", .Forward)
                    .ForwardDGN = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorAppointment/ForwardDGN", .ForwardDGN)
                    .Category = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorAppointment/Category", .Category)
                    ' CategoryID, ExtSend and AppointmentType use the int helper: text that CInt
                    ' rejects gives 0, and a missing node keeps the constructor value.
                    .CategoryID = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorAppointment/CategoryID", .CategoryID)
                    ' ForwardInfoOnly, ToMeToo and OutOfOffice use the bool helper, which reads
                    ' the "True"/"False" text that Boolean.ToString writes.
                    .ForwardInfoOnly = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorAppointment/ForwardInfoOnly", .ForwardInfoOnly)
                    .ToMeToo = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorAppointment/ToMeToo", .ToMeToo)
                    .Notes = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorAppointment/Notes", .Notes)
                    .NoteXtnd = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorAppointment/NoteXtnd", .NoteXtnd)
                    .OutOfOffice = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorAppointment/OutOfOffice", .OutOfOffice)
                    ' TFrom and TTo stay as text; they are not parsed or checked against From and
                    ' To.
                    .TFrom = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorAppointment/TFrom", .TFrom)
                    .TTo = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorAppointment/TTo", .TTo)
                    .Template = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorAppointment/Template", .Template)
                    .ExtSend = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorAppointment/ExtSend", .ExtSend)
                    .AppointmentType = xmlService_ReadXmlSingleNodeInnerTextRInt(xDoc, "/torrilorAppointment/AppointmentType", .AppointmentType)

                    ' Without a Switchfrom element, the switch time is midnight of the From date.
                    ' xmlService_AppointmentToXml always writes the element.
                    If xDoc.SelectSingleNode("/torrilorAppointment/Switchfrom") Is Nothing Then
                        ' Date already yields midnight, so AddHours(0) and AddMinutes(0) change
                        ' nothing: a From of 04.03.2020 gives a Switchfrom of 04.03.2020 00:00.
                        .Switchfrom = .From.Date.AddHours(0).AddMinutes(0)
                    Else
                        ' This relies on From having been read above, since it is the fallback.
                        .Switchfrom = xmlService_ReadXmlSingleNodeInnerTextRDateTime(xDoc, "/torrilorAppointment/Switchfrom", .From)
                    End If

                    ' The other WLB fields are read only when WLBActive is present. Without it,
                    ' WLBJustWLB, WlbAllowPrivate, WLBStart and WLBDeliver keep the values a new
                    ' object starts with.
                    If xDoc.SelectSingleNode("/torrilorAppointment/WLBActive") Is Nothing Then
                        ' With no WLBActive element, the flag is set to False explicitly rather
                        ' than left at the constructor value.
                        .WLBActive = False
                    Else
                        ' An empty WLBActive element gives False through the bool helper, but the
                        ' other WLB fields are still read in this branch.
                        .WLBActive = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorAppointment/WLBActive", .WLBActive)
                        Try
                            ' WLBJustWLB is the only WLB field in its own Try; the catch value
                            ' False applies only when the call throws.
                            .WLBJustWLB = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorAppointment/WLBJustWLB", .WLBJustWLB)
                        Catch ex As Exception
                            .WLBJustWLB = False
                        End Try
                        .WlbAllowPrivate = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorAppointment/WlbAllowPrivate", .WlbAllowPrivate)
                        ' WLBStart and WLBDeliver are written as dd.MM.yyyy HH:mm and parse back
                        ' with hour and minute, so seconds are lost on a round trip.
                        .WLBStart = xmlService_ReadXmlSingleNodeInnerTextRDateTime(xDoc, "/torrilorAppointment/WLBStart", .WLBStart)
                        .WLBDeliver = xmlService_ReadXmlSingleNodeInnerTextRDateTime(xDoc, "/torrilorAppointment/WLBDeliver", .WLBDeliver)

                    End If
                End With

            Else
                Dim strError As String = "Error: XmlToAppointment - Service Version unknown"
                Log.Debug(strError)
                Throw New Exception(strError)
            End If

        Catch ex As Exception
            ' Unlike the settings readers, the rethrown exception has no prefix, only the original
            ' message.
            Log.Error("XmlToAppointment - " + ex.Message)
            Throw New Exception(ex.Message.ToString)
        End Try

        ' Reached only when no exception occurred, so the caller receives either a version-checked
        ' object or an exception.
        Return MyAppointment

    End Function

    ''' <summary>
    ''' Returns the node's InnerText, which is "" for an empty element. Only a missing node or a
    ''' failed XPath returns defValue. Both cases are logged at error level, so every absent
    ''' optional element adds an error line to the log.
    ''' </summary>
    Private Function xmlService_ReadXmlSingleNodeInnerTextRString(ByVal xDoc As XmlDocument, ByVal xPath As String, ByVal defValue As String) As String
        Dim retval As String
        Dim xNode As XmlNode
        Try
            ' When several elements match, SelectSingleNode returns the first in document order,
            ' so later duplicates are ignored.
            xNode = xDoc.SelectSingleNode(xPath)
            If xNode IsNot Nothing Then
                ' InnerText joins the text of all descendants, so an element with child elements
                ' yields their text run together rather than failing.
                retval = xNode.InnerText
                Return retval
            Else
                ' The log line names the XPath and the root element name, which tells settings,
                ' user and appointment reads apart.
                Log.Error("xmlService_ReadXmlSingleNodeInnerTextRString - Node not found -- XPath: " & xPath & " -- in xDoc: " & xDoc.DocumentElement.LocalName)
            End If
        Catch ex As Exception
            ' An invalid XPath expression lands here; the call still returns defValue rather than
            ' throwing.
            Log.Error("xmlService_ReadXmlSingleNodeInnerTextRString - Error reading XML Node -- XPath: " & xPath & " -- in xDoc: " & xDoc.DocumentElement.LocalName & " -- " & ex.Message)
        End Try
        ' Reached after a missing node and after a caught error; a found node returns earlier,
        ' even when its text is empty.
        Return defValue
    End Function
    ''' <summary>
    ''' Empty text gives False, not defValue, and so does text that Convert.ToBoolean rejects. Only
    ''' a missing node or a failed XPath gives defValue, and that is logged as an error.
    ''' Convert.ToBoolean accepts "True"/"False" in any letter case with surrounding white space,
    ''' but not "1" or "0".
    ''' </summary>
    Private Function xmlService_ReadXmlSingleNodeInnerTextRBool(ByVal xDoc As XmlDocument, ByVal xPath As String, ByVal defValue As Boolean) As Boolean
        Dim retval As String
        Dim xNode As XmlNode
        Try
            xNode = xDoc.SelectSingleNode(xPath)
            If xNode IsNot Nothing Then
                retval = xNode.InnerText
                ' Empty text returns False at once and is not logged, so an empty element and an
                ' explicit False look the same to the caller.
                If String.IsNullOrEmpty(retval) Then Return False
                Try
                    ' Text such as "yes" or "1" makes Convert.ToBoolean throw, and the inner Catch
                    ' then returns False without logging.
                    Dim oBool As Boolean = Convert.ToBoolean(retval)
                    Return oBool
                Catch ex As Exception
                    'sollte no return abfangen
                    Return False
                End Try
            Else
                Log.Error("xmlService_ReadXmlSingleNodeInnerTextRBool - Node not found -- XPath: " & xPath & " -- in xDoc: " & xDoc.DocumentElement.LocalName)
            End If
        Catch ex As Exception
            Log.Error("xmlService_ReadXmlSingleNodeInnerTextRBool - Error reading XML Node -- XPath: " & xPath & " -- in xDoc: " & xDoc.DocumentElement.LocalName & " -- " & ex.Message)
        End Try
        Return defValue
    End Function
    ''' <summary>
    ''' Unparsable text gives 0, not defValue. Only a missing node or a failed XPath gives defValue,
    ''' and that is logged as an error. CInt parses with the current culture and rounds halves to
    ''' the even number, so "2.5" becomes 2 where "." is the decimal separator.
    ''' </summary>
    Private Function xmlService_ReadXmlSingleNodeInnerTextRInt(ByVal xDoc As XmlDocument, ByVal xPath As String, ByVal defValue As Integer) As Integer
        Dim xNode As XmlNode
        Try
            xNode = xDoc.SelectSingleNode(xPath)
            If xNode IsNot Nothing Then
                Try
                    ' Examples: "12" gives 12, "" throws and gives 0, and "3000000000" overflows
                    ' Integer and also gives 0; none of these cases is logged.
                    Return CInt(xNode.InnerText)
                Catch ex As Exception
                    Return 0
                End Try
            Else
                Log.Error("xmlService_ReadXmlSingleNodeInnerTextRInt - Node not found -- XPath: " & xPath & " -- in xDoc: " & xDoc.DocumentElement.LocalName)
            End If
        Catch ex As Exception
            Log.Error("xmlService_ReadXmlSingleNodeInnerTextRInt - Error reading XML Node -- XPath: " & xPath & " -- in xDoc: " & xDoc.DocumentElement.LocalName & " -- " & ex.Message)
        End Try
        Return defValue
    End Function

    ''' <summary>
    ''' Parses dd.MM.yyyy or dd.MM.yyyy HH:mm text, and also repairs zero dates and M/d/yyyy text. A
    ''' missing node or a conversion failure is logged and returns defValue. The zero-date and
    ''' malformed-date branches do not return defValue; they return fixed dates in 1980 or 1981, so
    ''' comparing the result with defValue does not tell you whether parsing succeeded.
    ''' </summary>
    Private Function xmlService_ReadXmlSingleNodeInnerTextRDateTime(ByVal xDoc As XmlDocument, ByVal xPath As String, ByVal defValue As DateTime) As DateTime
        Dim retval As String
        ' Because xNode starts as Nothing, an XPath error leaves it empty. That case is then
        ' logged twice, once as a read error and once as node not found, before defValue is
        ' returned.
        Dim xNode As XmlNode = Nothing
        Try
            xNode = xDoc.SelectSingleNode(xPath)
        Catch ex As Exception
            Log.Error("xmlService_ReadXmlSingleNodeInnerTextRDateTime - Error reading XML Node -- XPath: " & xPath & " -- in xDoc: " & xDoc.DocumentElement.LocalName & " -- " & ex.Message)
        End Try
        If xNode IsNot Nothing Then
            ' retval is rewritten as the parse proceeds, and every branch below works on the
            ' rewritten text.
            retval = xNode.InnerText
            ' oorg keeps the text exactly as read, so the ErrorMessages entries can show it next
            ' to the rewritten retval.
            Dim oorg As String = retval
            ' A bare zero date becomes 01.01.1980. Day and month are both 01, so
            ' Convert.ToDateTime gives the same date whatever day/month order the current culture
            ' uses.
            If retval = "01.01.0001" Then
                retval = "01.01.1980"
                Return Convert.ToDateTime(retval)
            End If
            ' A zero date that carries a time becomes 01.01.1981 with that time kept, e.g.
            ' "01.01.0001 08:30" gives 01.01.1981 08:30. If Convert.ToDateTime rejects the time
            ' part, the result is 01.01.1981 at midnight. The different year keeps this case apart
            ' from the date-only zero date above.
            If retval.StartsWith("01.01.0001 ") Then

                ' The StartsWith test ensures a space, so ar has at least two parts: "01.01.0001
                ' 08:30" gives "08:30" as its second part. A third part, such as an AM/PM marker,
                ' is ignored.
                Dim ar As String() = retval.Split(New Char() {" "c})
                Try
                    retval = "01.01.1981" + " " + ar(1)
                    Return Convert.ToDateTime(retval)

                Catch ex As Exception
                    retval = "01.01.1981"
                    Return Convert.ToDateTime(retval)
                End Try

            End If

            ' This Try covers the whole remaining parse. Exceptions from branches without their
            ' own Catch lead to the error entry below and then to defValue.
            Try
                'Exchange kann Zeiten im Format HH:mm oder HH.mm zurückliefern

                If retval.IndexOf("/") > -1 Or retval.IndexOf("-") > -1 Then


                    ' A hyphen also enters this branch, but only "/" is split on. So "2020-03-04"
                    ' leaves vb with one part, vb(1) throws, and the inner Catch returns
                    ' 01.01.1980.
                    Try
                        ' tb splits date, time and marker on spaces; "3/4/2020 3:15 PM" gives
                        ' three tokens.
                        Dim tb As String() = retval.Split(New Char() {" "c})
                        Dim vb As String() = tb(0).Split(New Char() {"/"c})
                        ' Reorders month/day/year into dd.MM.yyyy, e.g. "3/4/2020" gives
                        ' "04.03.2020". The time is appended when two or three
                        ' space-separated tokens exist (date, time, optional AM/PM). A time without
                        ' a marker, as in "3/4/2020 15:15", is kept as written.
                        retval = Format(CInt(vb(1)), "00") & "." & Format(CInt(vb(0)), "00") & "." & Format(CInt(vb(2)), "0000")
                        ' With four or more tokens the time is dropped and only the reordered date
                        ' is kept, which then parses to midnight.
                        If tb.Length = 2 OrElse tb.Length = 3 Then
                            ' The marker is compared in lower case, so "PM", "pm" and "Pm" all
                            ' count.
                            If tb.Length = 3 AndAlso tb(2).ToLower = "pm" Then
                                Dim sss As String() = tb(1).Split(New Char() {":"c})
                                ' h Mod 12 + 12 turns PM hours into 24-hour form: 12 PM gives 12
                                ' and 3 PM gives 15. AM hours use h Mod 12, so "12:30 AM"
                                ' becomes 0:30. Only the hour and minute survive, so "3:15:00 PM"
                                ' becomes "15:15".
                                Dim hh As Integer = CInt(sss(0)) Mod 12 + 12
                                tb(1) = hh.ToString & ":" & sss(1)
                            ElseIf tb.Length = 3 AndAlso tb(2).ToLower = "am" Then
                                Dim sss As String() = tb(1).Split(New Char() {":"c})
                                Dim hh As Integer = CInt(sss(0)) Mod 12
                                tb(1) = hh.ToString & ":" & sss(1)
                            End If
                            ' The result, for example "04.03.2020 15:15", continues into the
                            ' dotted parser below just like text that arrived in that form.
                            retval = retval & " " & tb(1)
                        End If

                    Catch ex As Exception
                        ' Any failure while reordering, such as a non-numeric part, returns this
                        ' fixed date and skips both the ErrorMessages entry and the error log.
                        retval = "01.01.1980"
                        Return Convert.ToDateTime(retval)
                    End Try
                End If

                ' From here every input is read as dd.MM.yyyy followed by an optional time; arr(0)
                ' is the date and arr(1) the time when present.
                Dim arr As String() = retval.Split(New Char() {" "c})
                ' val holds day, month and year in that order; "04.03.2020" gives 04, 03 and 2020.
                Dim val As String() = arr(0).Split(New Char() {"."c})
                ' A first date part longer than two characters, such as a year-first "2020.03.04",
                ' is recorded in gSettings.ErrorMessages. It is mapped to 01.01.1980 instead of
                ' being read with day and year swapped.
                If val(0).Length > 2 Then
                    gSettings.ErrorMessages.Add("xmlService_ReadXmlSingleNodeInnerTextRDateTime1: " & oorg & " - " & retval)
                    retval = "01.01.1980"
                    Return Convert.ToDateTime(retval)
                Else
                    If arr.Length > 1 Then
                        ' Times can arrive as HH.mm as well as HH:mm, and both become HH:mm here.
                        ' An hour-only time has no minute part, so brr(1) fails and the catch
                        ' below returns defValue.
                        arr(1) = arr(1).Replace(".", ":")
                        ' brr(0) is the hour and brr(1) the minute; a seconds part in brr(2) is
                        ' ignored.
                        Dim brr As String() = arr(1).Split(New Char() {":"c})
                        ' DateSerial rolls out-of-range parts over instead of failing, so month 13
                        ' moves into the next year. Seconds are never read. Example: "04.03.2020
                        ' 15.15" gives 4 March 2020 15:15:00.
                        Dim oDT As DateTime = DateSerial(CInt(val(2)), CInt(val(1)), CInt(val(0))).AddHours(CInt(brr(0))).AddMinutes(CInt(brr(1)))
                        ' AddSeconds(0) returns the same value; the result has zero seconds
                        ' because DateSerial starts at midnight and no seconds are added.
                        Return oDT.AddSeconds(0)
                    Else
                        ' A date without a time returns midnight. A date with fewer than three
                        ' dotted parts, such as "04.03", throws at val(2), and the Catch returns
                        ' defValue.
                        Return DateSerial(CInt(val(2)), CInt(val(1)), CInt(val(0)))
                    End If
                End If
            Catch ex As Exception
                ' Failures that reach this catch end in defValue, unlike the fixed sentinel dates
                ' returned above.
                gSettings.ErrorMessages.Add("xmlService_ReadXmlSingleNodeInnerTextRDateTime: " & oorg & " - " & retval)
                ' The log shows retval, the possibly rewritten text, while the ErrorMessages entry
                ' above holds both the original and the rewritten text.
                Log.Error("xmlService_ReadXmlSingleNodeInnerTextRDateTime - Error converting XML Node to DateTime -- XPath: " & xPath & " -- in xDoc: " & xDoc.DocumentElement.LocalName & " -- " & ex.Message & " -- " & retval)
            End Try
        Else
            Log.Error("xmlService_ReadXmlSingleNodeInnerTextRDateTime - Node not found -- XPath: " & xPath & " -- in xDoc: " & xDoc.DocumentElement.LocalName)
        End If
        ' The missing-node path and the conversion-failure path both end here with defValue; the
        ' fixed-date branches returned earlier.
        Return defValue
    End Function

    ''' <summary>
    ''' Builds an OofUser from encrypted directory XML whose root is torrilorUser. The sAMAccountName,
    ''' or "" when it is missing, goes to the constructor before any other field is read.
    ''' </summary>
    Public Function xmlService_XmlToUser(ByVal xmlString As String) As OofUser
        ' MyUser is assigned only inside the version branch, and every other path throws, so the
        ' Return below never hands back an unassigned value.
        Dim MyUser As OofUser
        Dim xDoc As New XmlDocument
        Dim xNodes As XmlNodeList
        Dim xNode As XmlNode
        Dim ServiceVersion As String
        Dim fakeuser As String

        Try

            xmlString = xmlService_GetXmlFromCryptedString(xmlString)


            xDoc.LoadXml(xmlString)

            ServiceVersion = xDoc.SelectSingleNode("/torrilorUser/@ServiceVersion").Value

            If ServiceVersion = "1.0" Or ServiceVersion = "2.0" Then

                ' A missing sAMAccountName logs an error and yields "", which is still passed to
                ' the constructor rather than ending the load.
                fakeuser = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/sAMAccountName", "")

                ' The constructor runs first, so every fallback below is the value the new OofUser
                ' holds after construction from this account name.
                MyUser = New OofUser(fakeuser)

                With MyUser

                    ' Body keeps the decrypted XML text, not the encrypted input.
                    .Body = xmlString

                    ' msExchHideFromAddressLists and deliverAndRedirect are the only fields here
                    ' read through the bool helper, so empty text in either gives False.
                    .HideFromAddressLists = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorUser/msExchHideFromAddressLists", .HideFromAddressLists)
                    ' Each field keeps its constructor value when its element is missing, and
                    ' takes the element text, possibly empty, when it is present.
                    .DisplayName = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/displayName", .DisplayName)
                    .Mail = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/mail", .Mail)
                    .AltRecipient = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/altRecipient", .AltRecipient)

                    .givenName = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/givenName", .givenName)
                    .sn = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/sn", .sn)
                    .initials = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/initials", .initials)
                    .Description = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/description", .Description)
                    .PhysicalDeliveryOfficeName = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/PhysicalDeliveryOfficeName", .PhysicalDeliveryOfficeName)
                    .TelephoneNumber = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/telephoneNumber", .TelephoneNumber)
                    .otherTelephone = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/otherTelephone", .otherTelephone)
                    .MailNickName = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/mailNickname", .MailNickName)
                    .wWWHomepage = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/wWWHomepage", .wWWHomepage)
                    .url = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/url", .url)
                    ' The element streetAddress feeds the property streetAdress; the spellings
                    ' differ, so search for both when renaming.
                    .streetAdress = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/streetAddress", .streetAdress)
                    .postOfficeBox = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/postOfficeBox", .postOfficeBox)
                    .l = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/l", .l)
                    .st = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/st", .st)
                    .postalCode = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/postalCode", .postalCode)
                    .CO = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/CO", .CO)
                    .UserPrincipalName = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/UserPrincipalName", .UserPrincipalName)
                    .logonWorkstations = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/logonWorkstations", .logonWorkstations)
                    .profilePath = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/profilePath", .profilePath)
                    .scriptPath = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/scriptPath", .scriptPath)
                    .homeDirectory = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/homeDirectory", .homeDirectory)
                    .homeDrive = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/homeDrive", .homeDrive)
                    .homePhone = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/homePhone", .homePhone)
                    .otherHomePhone = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/otherHomePhone", .otherHomePhone)
                    .pager = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/pager", .pager)
                    .otherPager = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/otherPager", .otherPager)
                    .mobile = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/mobile", .mobile)
                    .otherMobile = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/otherMobile", .otherMobile)
                    .FacsimileTelephoneNumber = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/facsimileTelephoneNumber", .FacsimileTelephoneNumber)
                    .otherFacsimileTelephoneNumber = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/otherFacsimileTelephoneNumber", .otherFacsimileTelephoneNumber)
                    .ipPhone = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/ipPhone", .ipPhone)
                    .otherIpPhone = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/otherIpPhone", .otherIpPhone)
                    .info = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/info", .info)
                    .title = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/title", .title)
                    .preferredLanguage = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/preferredLanguage", .preferredLanguage)
                    .department = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/department", .department)
                    .company = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/company", .company)
                    .manager = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/manager", .manager)
                    ' distinguishedName is taken as plain text; it is not split into its parts
                    ' here.
                    .DistinguishedName = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/distinguishedName", .DistinguishedName)
                    .personalTitle = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/personalTitle", .personalTitle)
                    .extensionName = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/extensionName", .extensionName)
                    .OurDisplayName = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/OurDisplayName", .OurDisplayName)
                    .DeliverAndRedirect = xmlService_ReadXmlSingleNodeInnerTextRBool(xDoc, "/torrilorUser/deliverAndRedirect", .DeliverAndRedirect)


                    ' Reads extensionAttribute1 to extensionAttribute15 into xData(1) to
                    ' xData(15), so xData needs at least 16 slots. Index 0 is not set here. A
                    ' missing attribute stores "" and logs an error.
                    For i As Integer = 1 To 15
                        ' For example, i = 7 reads extensionAttribute7 into xData(7); each missing
                        ' attribute logs its own error line.
                        .xData(i) = xmlService_ReadXmlSingleNodeInnerTextRString(xDoc, "/torrilorUser/extensionAttribute" & i.ToString, "")
                    Next

                    ' Each list is cleared before it is filled, so it holds only the groups or
                    ' delegates from this XML.
                    .MemberOf.Clear()
                    ' Each matching Group element adds its InnerText as one entry, so a user with
                    ' no memberOf element ends with an empty list.
                    xNodes = xDoc.SelectNodes("/torrilorUser/memberOf/Group")
                    For Each xNode In xNodes
                        ' Group names that appear twice in the XML are kept as separate entries.
                        .MemberOf.Add(xNode.InnerText)
                    Next

                    .delegateBL.Clear()

                    Try
                        ' This loop sits in a Try, so a failure stops adding delegates but keeps
                        ' those already added, and the rest of the load continues.
                        xNodes = xDoc.SelectNodes("/torrilorUser/msExchDelegateListBL/msExchDelegateUser")
                        For Each xNode In xNodes
                            .delegateBL.Add(xNode.InnerText)
                        Next
                    Catch ex As Exception
                    End Try

                    .publicDelegatesBL.Clear()
                    Try
                        ' Both delegate lists sit under msExchDelegateListBL and are told apart by
                        ' the child element name.
                        xNodes = xDoc.SelectNodes("/torrilorUser/msExchDelegateListBL/publicDelegatesBL")
                        For Each xNode In xNodes
                            .publicDelegatesBL.Add(xNode.InnerText)
                        Next
                    Catch ex As Exception
                    End Try


                End With

            Else
                Dim strError As String = "Error: XmlToUser - Service Version unknown"
                Log.Debug(strError)
                Throw New Exception(strError)
            End If

        Catch ex As Exception
            ' The rethrown exception carries only the original message, without any prefix.
            Log.Error("XmlToUser - " + ex.Message)
            Throw New Exception(ex.Message.ToString)
        End Try

        Return MyUser

    End Function

    ''' <summary>
    ''' Writes an appointment as encrypted XML that xmlService_XmlToAppointment can read back.
    ''' ServiceVersion "1.0" is one of the two versions that reader accepts.
    ''' </summary>
    Public Function xmlService_AppointmentToXml(ByVal app As UserPropertiesInfo) As String
        ' StringWriter reports UTF-16 as its encoding, so the XML declaration written below names
        ' utf-16.
        Dim strWriter As New StringWriter
        Dim FinalString As String

        Try

            ' The writer wraps strWriter, and its buffered output reaches strWriter only after
            ' Flush.
            Dim xmlRequestWriter As New XmlTextWriter(strWriter)

            ' Formatting.None writes the whole document without line breaks or indentation.
            xmlRequestWriter.Formatting = Formatting.None
            ' WriteStartDocument adds the XML declaration before the root, so the encrypted string
            ' includes it.
            xmlRequestWriter.WriteStartDocument()
            xmlRequestWriter.WriteStartElement("torrilorAppointment")

            ' The reader accepts only "1.0" or "2.0", so changing this value also requires
            ' changing the reader's version check.
            xmlRequestWriter.WriteAttributeString("ServiceVersion", "1.0")

            ' WriteElementString escapes characters such as & and <, and a Nothing or empty value
            ' gives an empty element that reads back as "".
            xmlRequestWriter.WriteElementString("SAMAccountName", app.SAMAccountName)

            ' From and To are written as date only (dd.MM.yyyy), so their time of day is lost on a
            ' round trip. For example, 4 March 2020 15:15 is written as "04.03.2020". A zero date
            ' is written as "01.01.0001", which the reader turns into 01.01.1980.
            Dim from As String = Format(app.From.Day, "00") + "." + Format(app.From.Month, "00") + "." + Format(app.From.Year, "0000")
            xmlRequestWriter.WriteElementString("From", from)

            ' To uses the same date-only format as From, so its time of day is lost as well.
            Dim too As String = Format(app.To.Day, "00") + "." + Format(app.To.Month, "00") + "." + Format(app.To.Year, "0000")
            xmlRequestWriter.WriteElementString("To", too)

            xmlRequestWriter.WriteElementString("UserTimezone", app.UserTimezone)
            xmlRequestWriter.WriteElementString("Forward", app.Forward)
            xmlRequestWriter.WriteElementString("ForwardDGN", app.ForwardDGN)
            xmlRequestWriter.WriteElementString("Category", app.Category)
            ' CategoryID, ExtSend and AppointmentType are written with Integer.ToString and read
            ' back with CInt.
            xmlRequestWriter.WriteElementString("CategoryID", app.CategoryID.ToString)
            ' Boolean.ToString writes "True" or "False", which Convert.ToBoolean in the reader
            ' accepts.
            xmlRequestWriter.WriteElementString("ForwardInfoOnly", app.ForwardInfoOnly.ToString)
            xmlRequestWriter.WriteElementString("ToMeToo", app.ToMeToo.ToString)
            xmlRequestWriter.WriteElementString("Notes", app.Notes)
            xmlRequestWriter.WriteElementString("NoteXtnd", app.NoteXtnd)
            ' givenName and sn are always written empty, and the appointment reader does not read
            ' them.
            xmlRequestWriter.WriteElementString("givenName", "")
            xmlRequestWriter.WriteElementString("sn", "")
            xmlRequestWriter.WriteElementString("OutOfOffice", app.OutOfOffice.ToString)

            ' TFrom and TTo are written as the strings they hold; no time formatting is applied.
            xmlRequestWriter.WriteElementString("TFrom", app.TFrom)
            xmlRequestWriter.WriteElementString("TTo", app.TTo)
            xmlRequestWriter.WriteElementString("Template", app.Template)
            xmlRequestWriter.WriteElementString("ExtSend", app.ExtSend.ToString)
            xmlRequestWriter.WriteElementString("AppointmentType", app.AppointmentType.ToString)
            ' Written as dd.MM.yyyy HH:mm, the form the date helper parses back, with seconds
            ' dropped. A zero date becomes "01.01.0001 00:00", which the reader turns into
            ' 01.01.1981.
            Dim switchfrom As String = Format(app.Switchfrom.Day, "00") + "." + Format(app.Switchfrom.Month, "00") + "." + Format(app.Switchfrom.Year, "0000") + " " + Format(app.Switchfrom.Hour, "00") + ":" + Format(app.Switchfrom.Minute, "00")
            ' ToString on a String returns the same text; for example, 4 March 2020 15:15 is
            ' written as "04.03.2020 15:15".
            xmlRequestWriter.WriteElementString("Switchfrom", switchfrom.ToString)

            ' WLBActive is always written, so the reader always takes the WLB fields from XML
            ' produced here.
            xmlRequestWriter.WriteElementString("WLBActive", app.WLBActive.ToString)
            xmlRequestWriter.WriteElementString("WlbAllowPrivate", app.WlbAllowPrivate.ToString)
            ' WLBStart and WLBDeliver use the same dd.MM.yyyy HH:mm form; 2 January 2021 07:05 is
            ' written as "02.01.2021 07:05".
            Dim jobstart As String = Format(app.WLBStart.Day, "00") + "." + Format(app.WLBStart.Month, "00") + "." + Format(app.WLBStart.Year, "0000") + " " + Format(app.WLBStart.Hour, "00") + ":" + Format(app.WLBStart.Minute, "00")
            xmlRequestWriter.WriteElementString("WLBStart", jobstart.ToString)
            Dim jobend As String = Format(app.WLBDeliver.Day, "00") + "." + Format(app.WLBDeliver.Month, "00") + "." + Format(app.WLBDeliver.Year, "0000") + " " + Format(app.WLBDeliver.Hour, "00") + ":" + Format(app.WLBDeliver.Minute, "00")
            xmlRequestWriter.WriteElementString("WLBDeliver", jobend.ToString)
            ' WLBJustWLB is written after the dates; the reader finds elements by name, so element
            ' order does not matter to it.
            xmlRequestWriter.WriteElementString("WLBJustWLB", app.WLBJustWLB.ToString)

            ' Closes the root element, which is the only element still open at this point.
            xmlRequestWriter.WriteEndElement()
            ' Flush pushes buffered output into strWriter before its text is taken below.
            xmlRequestWriter.Flush()

            ' The whole text, declaration included, is encrypted, matching the decrypt-then-parse
            ' order of the readers.
            Dim xmlExchange As String = xmlService_CreateCryptedString(strWriter.ToString)
            xmlRequestWriter = Nothing

            FinalString = xmlExchange

        Catch ex As Exception
            ' Any failure, including one in encryption, is logged and rethrown with only its
            ' message.
            Log.Error("AppointmentToXml - " + ex.Message)
            Throw New Exception(ex.Message.ToString)
        End Try
        ' FinalString is assigned only at the end of the Try, and every failure rethrows, so the
        ' function returns the encrypted text or throws.
        Return FinalString

    End Function

End Module
