' Runs one out-of-office pass for a single customer against Microsoft Graph. RunOOFService loads
' the customer and reads the local settings file. It then reads the settings stored in a service
' user's contact notes and pulls that user's calendar for the coming days.
' Service_Events2UserpropertiesInfo converts the events, and CleanUpAppointments turns their
' addresses into a queue of OofUser items in UsersList and UsersBaseList. Each queued user goes
' through ProcessUser, with templates cached by GetTemplate, and the run ends by writing state,
' temp-user data and a text report back to Graph. The lists and counters are instance state, and
' InitValues resets the queue and counter at the start of each run.
Imports galnetix.Data
Imports galnetix.Data.Models
Imports System.Globalization
Imports NLog
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Xml
Imports Independentsoft.Webdav.Exchange
Imports galnetix.ci_admin_web
Imports System.Web.UI
Imports System.Web
Imports System.DirectoryServices
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports Microsoft.Graph
Imports System.Net.Http
Imports Azure.Identity
Imports System.Linq.Expressions
Imports System.ServiceModel
Imports galnetix.HandleTempDates
Imports System.Data.SqlClient

Partial Public Class clsMSGOoFService
    Private Log As Logger = LogManager.GetCurrentClassLogger

    ''' <summary>
    ''' Graph client for the customer's tenant, created in RunOOFService before any Graph query,
    ''' including the one GetTemplate makes.
    ''' </summary>
    Protected _mssService As GraphServiceClient
    Public SetOOFState As Boolean = False
    Public ResetOOFState As Boolean = False
    ''' <summary>
    ''' Per-run user bookkeeping: UsersList is the work queue, consumed from the front, and
    ''' UsersBaseList keeps every distinct user queued in this run. Its count is compared with the
    ''' licence quantity and with Usersprocessed to end the processing loop.
    ''' </summary>
    Private UsersErrorList As New List(Of OofUser)
    ''' <summary>
    ''' Lock object that serialises GetTemplate, so the cache lookup and the later Add act as one
    ''' step for concurrent callers.
    ''' </summary>
    Private oSyncTemplate As New Object
    Private UsersOutOfOffice As New List(Of String)
    Private Usersprocessed As Integer = 0
    Private UsersList As New List(Of OofUser)
    Private UsersBaseList As New List(Of OofUser)
    ''' <summary>
    ''' Whether this list holds entries at the end of RunOOFService decides between creating temp
    ''' users and running DBTempBeforeActionToDB.
    ''' </summary>
    Public strTempListe As New List(Of String)
    Private MaxLicencesReached As Boolean = False
    Private bUserProcessComplete As Boolean = False
    ''' <summary>
    ''' Loaded from the temp-users contact notes near the start of RunOOFService.
    ''' </summary>
    Public DBTempBevoreAction As New List(Of String)
    Public Property CustomerID As String
    Public Sub New(customer As String)
        CustomerID = customer
    End Sub

    ''' <summary>
    ''' Returns True only when every step ran. Any missing input (customer, settings file, tenant
    ''' id, Graph settings, appointments) mails an error and returns False. Any exception is caught
    ''' below, mailed with its message, and also gives False.
    ''' </summary>
    Public Function RunOOFService() As Boolean
        Try

            InitValues()
            ' Drops the first character and parses the rest as the number: "C0000042" gives
            ' "0000042", then 42. An empty id or non-numeric rest throws into the outer Catch.
            Dim customerIdStr As String = CustomerID.Substring(1)
            Dim customerNumber As Integer = CInt(customerIdStr)

            Log.Debug($"RunOOFService - Customer: {CustomerID} Started: {Date.Now.ToString()}")

            Dim customer As Customer = UserFromAnyWhereBase.GetCustomer(customerNumber)
            If customer Is Nothing Then
                Log.Debug($"RunOOFService - Customer is nothing: {CustomerID}")
                SendMail.sWebService("OOF-Service", "Customer is nothing: " & CustomerID, "", "Error", "")
                Return False
            End If

            ' Rebuilds the id with seven zero-padded digits, so 42 becomes "C0000042" whatever
            ' padding the input had.
            Dim customerIdString As String = $"C{customerNumber:D7}"
            Dim sfileName As String = Path.Combine(PathHelper.GetOOFCustomerPath(customerIdString), "ci-oof.xml")
            If Not System.IO.File.Exists(sfileName) Then
                Log.Debug($"RunOOFService - Settings File not exist: {sfileName}")
                SendMail.sWebService("OOF-Service", "Settings File not exist: " & sfileName, "", "Error", "")
                Return False
            End If
            Dim ciSettings As clsTorriLorSettings = clsOoFXML.XMLReaderOof(sfileName)

            Dim TenantID As String = customer.MicrosoftTenantId
            If String.IsNullOrEmpty(TenantID) Then
                Log.Debug($"RunOOFService - TenantID of customer {customer.Id} is empty.")
                SendMail.sWebService("OOF-Service", $"RunOOFService - TenantID of customer {customer.Id} is empty.", "", "Error", "")
                Return False
            End If

            _mssService = MSGraph_InitGraphServiceClient(TenantID)


            ' The encrypted form of the configured cloud user is what addresses the service
            ' mailbox in every following Graph call.
            Dim sServiceUser As String = New CryptEncrypt().PassWord_EnCrypt(ciSettings.INI_CloudServerUser)


            Dim CustomerSettings As Settings = Nothing

            Dim ser As New Serializer

            ' Settings live in the PersonalNotes of a contact found by its fileAs value. With no
            ' match, filesponse(0) throws, the inner Catch logs it and the Nothing check below
            ' ends the run.
            Dim filesponse = _mssService.Users(sServiceUser).Contacts.Request().Filter("fileAs eq '_ci-oof-service@defaultdomain.com'").GetAsync.Result
            Try
                CustomerSettings = xmlService_MSGXmlToMainSettings(filesponse(0).PersonalNotes)
            Catch ex As Exception
                Log.Error($"RunOOFService - Problem on get CustomerSettings JSON: {ex.Message}")
            End Try
            If CustomerSettings Is Nothing Then
                Log.Debug($"RunOOFService - CustomerSettings is nothing")
                SendMail.sWebService("OOF-Service", "RunOOFService - CustomerSettings is nothing", "", "Error", "")
                Return False
            End If

            Dim filesponse2 = _mssService.Users(sServiceUser).Contacts.Request().Filter("fileAs eq '_ci-oof-temp-users1@defaultdomain.com'").GetAsync.Result
            ' Each matching contact replaces the list, so with several matches the last one read
            ' is kept.
            For i = 0 To filesponse2.Count - 1
                DBTempBevoreAction = xmlService_XmlToTempOofUsers(filesponse2(i).PersonalNotes)
            Next

            Dim TimeMinFrom As Date = Today()
            ' Covers today from midnight to 23:59:59 four days later, five calendar days in all.
            ' Both ends are sent to CalendarView as UTC round-trip ("o") strings.
            Dim TimeMinTo As Date = TimeMinFrom.AddHours(23).AddMinutes(59).AddSeconds(59).AddDays(4)

            Log.Debug($"RunOOFService - Awaiting result of Appointments...")

            ' Format the dates in the required format and pass them to the OData query
            Dim StartTime As String = TimeMinFrom.ToUniversalTime().ToString("o")
            Dim EndTime As String = TimeMinTo.ToUniversalTime().ToString("o")

            Dim opts As New List(Of QueryOption)()
            opts.Add(New QueryOption("startDateTime", StartTime))
            opts.Add(New QueryOption("endDateTime", EndTime))

            Dim collections = _mssService.Users(sServiceUser).Calendar.CalendarView.Request(opts).GetAsync.Result

            Log.Debug($"RunOOFService - Got result of Appointments - Fetch to UserPropertiesInfo")
            Dim Appointments As List(Of UserPropertiesInfo) = Service_Events2UserpropertiesInfo(collections)
            Log.Debug($"RunOOFService - Fetched to UserPropertiesInfo:   {Appointments.Count}")
            ' Called for its effect of queueing users in UsersList and UsersBaseList; the returned
            ' list is not used.
            CleanUpAppointments(Appointments)

            Dim AzureAppointments = Appointments

            If AzureAppointments Is Nothing Then
                Log.Debug($"RunOOFService - AzureAppointments Is nothing")
                SendMail.sWebService("OOF-Service", "AzureAppointments Is nothing", "", "Error", "")
                Return False
            End If

            AzureAppointments.Sort(AddressOf CompareUserPropInfo)

            ' Only flags and logs the excess; the flag later adds a line to the report.
            If UsersBaseList.Count > CustomerSettings.INI_Quantity Then
                MaxLicencesReached = True
                LogMe(LogLevel.Error, $"Licence count reached: {CustomerSettings.INI_Quantity} - Next users skipped.")
            End If

            LogMe(LogLevel.Info, $"Compare MSGraph Appointments: {AzureAppointments.Count} Users: {UsersList.Count}")

            ' MailboxSettings is added to the user $select list for this run only.
            Dim strUserSelectvalues = Me._selectValuesUser & ",MailboxSettings"
            Dim lExtensionSelectedValues = GetCustomerExtensionsSelected(customerNumber)
            Dim sExtensionSelectedValues As String = ""

            ' Joins the selected extension names with commas, e.g. {"a","b"} gives "a,b"; an empty
            ' list leaves an empty string.
            For tel = 0 To lExtensionSelectedValues.Count - 1
                sExtensionSelectedValues &= lExtensionSelectedValues(tel)
                If tel <> lExtensionSelectedValues.Count - 1 Then
                    sExtensionSelectedValues &= ","
                End If
            Next

            If UsersList.Count > 0 Then
                ' Templates and groups are loaded from Graph only when there are users to process
                ' and the settings did not already carry them.
                If CustomerSettings.Templates.Count = 0 Then
                    Log.Debug("OofAction.aspx CheckAndRedirect: Init OOF Templates.")
                    Dim templists = _mssService.Users(sServiceUser).Contacts.Request().Filter("startswith(fileAs, '_ci-oof-template_')").GetAsync.Result
                    For i = 0 To templists.Count - 1
                        Dim lTemp = templists(i)
                        Console.WriteLine(lTemp.DisplayName)
                        Dim sTempname As String = lTemp.DisplayName
                        ' The template name is the display name with the fixed prefix and suffix
                        ' removed; these are the names GetTemplate later looks up.
                        sTempname = sTempname.Replace("_ci-oof-template_", "").Replace("@defaultdomain.com", "")
                        CustomerSettings.Templates.Add(sTempname)
                    Next
                    Log.Debug("OofAction.aspx CheckAndRedirect: Init OOF Templates. Done.")
                End If

                If CustomerSettings.GroupInfoList.Count = 0 Then
                    Log.Debug("modbase.vb CheckAndRedirect: Init Groups.")
                    Dim filesponse3 = _mssService.Users(sServiceUser).Contacts.Request().Filter("fileAs eq '_ci-oof-groups@defaultdomain.com'").GetAsync.Result
                    ' As with the temp users, each matching contact overwrites GroupInfoList, so
                    ' the last one wins.
                    For i = 0 To filesponse3.Count - 1
                        Dim lGroup = filesponse3(i)
                        Console.WriteLine(lGroup.PersonalNotes)
                        CustomerSettings.GroupInfoList = xmlService_XmlToGroups(lGroup.PersonalNotes)
                    Next
                    Log.Debug("modbase.vb CheckAndRedirect: Init Groups. Done.")
                End If
            End If

            ' The outer loop repeats until Usersprocessed equals UsersBaseList.Count, so users
            ' added to UsersList while processing are also handled. After each pass
            ' bUserProcessComplete is set back to True, so the exit then depends only on that
            ' count. With no users, both counts are 0 and one pass ends it.
            bUserProcessComplete = True
            Do
                While UsersList.Count > 0
                    bUserProcessComplete = False
                    Dim CurrentUser As OofUser = UsersList(0)

                    UsersList.RemoveAt(0)

                    ' The tag is the 1-based position formatted to five digits, so the third user
                    ' processed gets "0-00003".
                    ProcessUser(strUserSelectvalues, sExtensionSelectedValues, CurrentUser, ciSettings, Appointments, "0-" & (Usersprocessed + 1).ToString("00000"), sServiceUser, CustomerSettings)
                    Usersprocessed += 1
                End While
                bUserProcessComplete = True
            Loop While bUserProcessComplete = False OrElse Usersprocessed <> UsersBaseList.Count

            Delay(1)

            ' File name is day, month and four-digit year with no separators, plus ".cus", so a
            ' later run on the same day uses the same name.
            Dim sCusFileName As String = $"{Format(Date.Now, "ddMMyyyy")}.cus"
            SaveCUSState(sServiceUser, sCusFileName, UsersOutOfOffice)

            If strTempListe.Count > 0 Then
                Dim Task1 = Service_TempOofUsers_Create(sServiceUser, strTempListe)
                Dim reslt = Task1.Result
            Else
                ' The DB step runs on the thread pool, but reading Result blocks here until it
                ' finishes.
                Dim Task2 = Task.Run(Function() DBTempBeforeActionToDB())
                Dim resTask2 = Task2.Result
                Log.Info("TEMPListe Count=0")
            End If

            'Lösche PrevLe und setze die Users ohne Appointement 
            HandleTempDates(strUserSelectvalues, sExtensionSelectedValues, sServiceUser, CustomerSettings)

            LogMe(LogLevel.Info, $"Licence-Information used {Me.UsersBaseList.Count} of {CustomerSettings.INI_Quantity}")

            ' Zero-padded timestamp in day.month.year hour:minute:second form, used to bracket the
            ' report.
            Dim sLogState As String = Format(Date.Now.Day, "00") & "." & Format(Date.Now.Month, "00") & "." & Format(Date.Now.Year, "0000") & " " & Format(Date.Now.Hour, "00") & ":" & Format(Date.Now.Minute, "00") & ":" & Format(Date.Now.Second, "00")

            Dim Logstrings As String = String.Empty
            Dim HtmlLogstrings As String = $"--- {sLogState}: Last Run - Logs: {Logstrings} --- " & Environment.NewLine
            HtmlLogstrings = $"{HtmlLogstrings}Licence-Information used {Me.UsersBaseList.Count} of {CustomerSettings.INI_Quantity}" & Environment.NewLine
            If MaxLicencesReached = True Then
                HtmlLogstrings = $"{HtmlLogstrings}Check to buy more Licences!" & Environment.NewLine
            End If

            ' The report lists all error messages, and info messages only when there is at least
            ' one error. The licence line added to ErrorMessages below comes after the report text
            ' is built, so it is not part of this report.
            For i As Integer = 0 To Me.ErrorMessages.Count - 1
                HtmlLogstrings = $"{HtmlLogstrings}{Me.ErrorMessages(i)}{Environment.NewLine}"
            Next

            If ErrorMessages.Count > 0 Then
                HtmlLogstrings = $"{HtmlLogstrings}---Information---{Environment.NewLine}"
                For i As Integer = 0 To Me.InfoMessages.Count - 1
                    HtmlLogstrings = $"{HtmlLogstrings}{Me.InfoMessages(i)}{Environment.NewLine}"
                Next
                ErrorMessages.Add("Licence-Information used " & UsersBaseList.Count & " of " & CustomerSettings.INI_Quantity & Environment.NewLine)
            End If
            HtmlLogstrings = $"{HtmlLogstrings}--- {sLogState}: Last Run End --- " & Environment.NewLine
            ' The finished report is stored in a named service contact. Waiting on Result means
            ' the run returns only after the write completes or throws.
            Dim Task3 = Service_Universal_Create(sServiceUser, "_ci-oof-servicestate@defaultdomain.com", HtmlLogstrings)
            Dim reslt2 = Task3.Result

            Return True
        Catch ex As Exception
            SendMail.sWebService("OOF-Service", "Customer ERROR: " & CustomerID, ex.Message, "Error", "")
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Any failure reading the per-customer file gives an empty list, so users are then queried
    ''' without extension attributes.
    ''' </summary>
    Public Function GetCustomerExtensionsSelected(customerId As Integer) As List(Of String)
        Try
            Return FileUtils.ReadLines(PathHelper.CustomerExtensionsSelectedFilePath(customerId))
        Catch ex As Exception
            Return New List(Of String)
        End Try
    End Function

    ''' <summary>
    ''' Shared and stateless. It builds an app-only client secret credential for the given tenant on
    ''' the public Azure authority and requests the default Graph scope, so the app's granted
    ''' application permissions apply.
    ''' </summary>
    Public Shared Function MSGraph_InitGraphServiceClient(sTenantID As String) As Microsoft.Graph.GraphServiceClient
        ' Use the client ID and client secret that you obtained during app registration in Azure
        Dim scopes As IEnumerable(Of String) = New String() {"https://graph.microsoft.com/.default"}

        'Tenant ID customer
        Dim tenantId As String = sTenantID
        'OOF App ApplicationID
        Dim clientId As String = "YOUR_CLIENT_ID"
        Dim clientSecret As String = "YOUR_CLIENT_SECRET"
        Dim options As New TokenCredentialOptions() With {
            .AuthorityHost = AzureAuthorityHosts.AzurePublicCloud
        }

        ' Initialize Microsoft Graph client with client secret credentials
        Dim clientSecretCredential As Azure.Identity.ClientSecretCredential = New ClientSecretCredential(tenantId, clientId, clientSecret, options)
        Return New Microsoft.Graph.GraphServiceClient(clientSecretCredential, scopes, Nothing)
    End Function

    ''' <summary>
    ''' Writes one semicolon-separated line per appointment (mail, from, to, Exchange id),
    ''' overwriting any earlier file of the same name. CStr formats the dates with the current
    ''' culture.
    ''' </summary>
    Private Sub WriteAppointmentsToFile(sFileName As String, AppointmentList As List(Of UserPropertiesInfo))
        Dim buffer As String = String.Empty
        For i As Integer = 0 To AppointmentList.Count - 1
            Dim appointment As UserPropertiesInfo = AppointmentList(i)
            buffer &= appointment.eMail & ";" & CStr(appointment.From) & ";" & CStr(appointment.To) & ";" & appointment.ExchangeID & Environment.NewLine
        Next
        System.IO.File.WriteAllText(Path.Combine("T:\", sFileName & ".log"), buffer)
    End Sub

    ''' <summary>
    ''' Clears the queue, base list and counter that the loop in RunOOFService compares, so a
    ''' repeated run on the same instance starts its count from zero.
    ''' </summary>
    Private Sub InitValues()

        Me.UsersList.Clear()
        Me.UsersBaseList.Clear()
        Me.Usersprocessed = 0


    End Sub

    ''' <summary>
    ''' Returns the template body for a name, caching it per settings object. A name with no
    ''' matching contact caches an empty string, so Graph is asked only once per name.
    ''' </summary>
    Private Function GetTemplate(sServiceUser As String, sTemplateName As String, CustomerSettings As Settings) As String
        SyncLock oSyncTemplate
            If CustomerSettings.TemplateContentdict.ContainsKey(sTemplateName) Then
                Return CustomerSettings.TemplateContentdict(sTemplateName)
            End If

            Dim sTemplate As String = String.Empty

            ' Single quotes are doubled to escape the OData string literal, e.g. "O'Neil" becomes
            ' "O''Neil".
            Dim filesponse = _mssService.Users(sServiceUser).Contacts.Request().Filter("fileAs eq '_ci-oof-template_" & sTemplateName.Replace("'", "''") & "@defaultdomain.com'").GetAsync.Result
            If filesponse.Count > 0 Then
                Console.WriteLine(filesponse(0).PersonalNotes)
                sTemplate = filesponse(0).PersonalNotes
            Else
                sTemplate = ""
            End If

            ' Add throws on a duplicate key. The lock and the check above already prevent that
            ' here, and the Catch only logs it.
            Try
                CustomerSettings.TemplateContentdict.Add(sTemplateName, sTemplate)
            Catch ex As Exception
                Dim sMsg1 As String = $"Template-already in List: {sTemplateName}"
                Log.Info(sMsg1)
            End Try
            Return sTemplate
        End SyncLock
    End Function


    ''' <summary>
    ''' Info, Error and Fatal messages are also collected in InfoMessages or ErrorMessages, which
    ''' RunOOFService writes into the run report. Trace and Debug only go to the logger.
    ''' </summary>
    Private Sub LogMe(logLevel As LogLevel, message As String)
        Select Case logLevel
            Case LogLevel.Trace
                Log.Trace(message)
            Case LogLevel.Debug
                Log.Debug(message)
            Case LogLevel.Info
                Log.Info(message)
                Me.InfoMessages.Add(message)
            Case LogLevel.Error
                Log.Error(message)
                Me.ErrorMessages.Add(message)
            Case LogLevel.Fatal
                Log.Fatal(message)
                Me.ErrorMessages.Add(message)
        End Select
    End Sub

    ''' <summary>
    ''' With sFound left empty, each address containing "@" that is not yet in UsersBaseList is
    ''' queued in both lists, and the input list is returned unchanged. A non-empty sFound would
    ''' queue only the matching address and return only its appointments.
    ''' </summary>
    Private Function CleanUpAppointments(Appointments As List(Of UserPropertiesInfo)) As List(Of UserPropertiesInfo)
        Dim activeGrp As New GroupModel
        activeGrp.Groupname = "System-Users in view"
        Dim sFound As String = String.Empty
        Dim LoadingList As List(Of UserPropertiesInfo) = Appointments
        Dim AppointmentsResult As New List(Of UserPropertiesInfo)

        For Each Person As UserPropertiesInfo In LoadingList
            ' The SAMAccountName value, lower-cased, is used as the user key and mail address.
            Dim User As New OofUser(Person.SAMAccountName.ToLower)
            User.Mail = Person.SAMAccountName.ToLower
            If User.Mail.Contains("@") Then
                User.DistinguishedName = Person.SAMAccountName
                User.OurDisplayName = Person.SAMAccountName
                User.DisplayName = Person.SAMAccountName
                ' Duplicate detection relies on OofUser equality as Contains applies it.
                If Not UsersBaseList.Contains(User) AndAlso Not UsersBaseList.Contains(User) Then
                    If Not String.IsNullOrEmpty(sFound) Then
                        If User.Mail.ToLower = sFound.ToLower Then
                            UsersBaseList.Add(User)
                            UsersList.Add(User)
                            AppointmentsResult.Add(Person)
                        End If
                    Else
                        UsersBaseList.Add(User)
                        UsersList.Add(User)
                    End If

                End If
            End If
        Next
        If String.IsNullOrEmpty(sFound) Then
            Return LoadingList
        Else
            Return AppointmentsResult
        End If
    End Function

    ''' <summary>
    ''' Series masters are kept across calls so that occurrences can be mapped back to them by
    ''' SeriesMasterId.
    ''' </summary>
    Dim SeriesMasterAppointments As New List(Of [Event])
    ''' <summary>
    ''' The $select field list for Graph user queries.
    ''' </summary>
    Private _selectValuesUser As String = "id,mail,accountEnabled,ageGroup,city,companyName,country,createdDateTime,creationType,department,onPremisesSyncEnabled,displayName,employeeId,faxNumber,givenName,jobTitle,onPremisesLastSyncDateTime,legalAgeGroupClassificationmail,mailNickname,mobilePhone,onPremisesDistinguishedName,onPremisesSamAccountName,onPremisesSecurityIdentifier,otherMails,officeLocation,postalCode,preferredLanguage,proxyAddresses,signinSessionsValidFromDateTime,showInAddressList,sipProxyAddress,state,streetAddress,surname,businessPhones,usageLocation,identities,userPrincipalName,userState,userType,employeeId,extensionAttribute1,extensionAttribute2,extensionAttribute3,extensionAttribute4,extensionAttribute5,extensionAttribute6, extensionAttribute7, extensionAttribute8, extensionAttribute9,extensionAttribute10,extensionAttribute11, extensionAttribute12, extensionAttribute13, extensionAttribute14, extensionAttribute15"
    Private _selectValuesGroup As String = "id,displayName,description,mail,mailEnabled,securityEnabled,proxyAddresses,renewedDateTime"
    Public Function Service_Events2UserpropertiesInfo(result As ICalendarCalendarViewCollectionPage) As List(Of UserPropertiesInfo)
        Dim AppointmentList As New List(Of UserPropertiesInfo)
        Try
            ' Each event is converted in its own Try, so a failing event is recorded in
            ' gSettings.ErrorMessages and the rest still convert.
            For i As Integer = 0 To result.Count - 1
                Try
                    Dim ui As UserPropertiesInfo
                    Dim locEvent As [Event] = result(i)
                    ' Masters are only stored and not added to the result. An occurrence finds its
                    ' master only if the master was stored first; otherwise Find returns Nothing,
                    ' which is passed on.
                    If locEvent.Type = EventType.SeriesMaster Then
                        SeriesMasterAppointments.Add(locEvent)
                        Continue For
                    End If
                    If locEvent.Type = EventType.Occurrence Then
                        Dim printOccurrence = SeriesMasterAppointments.Find(Function(x) x.Id = locEvent.SeriesMasterId)
                        ' From here on the occurrence is replaced by its master, so the
                        ' appointment added below is built from the master event.
                        locEvent = printOccurrence
                        Dim ui_occurrence = EventToUserproperties(printOccurrence)
                        Dim dTimeFrom As Date = DateSerial(ui_occurrence.Switchfrom.Year, ui_occurrence.Switchfrom.Month, ui_occurrence.Switchfrom.Day).AddHours(ui_occurrence.Switchfrom.Hour).AddMinutes(ui_occurrence.Switchfrom.Minute)
                        Dim fromOccur As Date = ui_occurrence.From
                        If Not String.IsNullOrEmpty(ui_occurrence.TFrom) Then
                            ' TFrom is read as "hours:minutes", so "08:30" gives hours 8 and
                            ' minutes 30, and fromOccur becomes the date of From at 08:30. Without
                            ' TFrom it is that date at midnight.
                            Dim timeParts As String() = Split(ui_occurrence.TFrom, ":")
                            Dim hours As Integer = CInt(timeParts(0))
                            Dim minutes As Integer = CInt(timeParts(1))

                            fromOccur = New Date(ui_occurrence.From.Ticks).Date.AddHours(hours).AddMinutes(minutes)
                        Else
                            fromOccur = New Date(ui_occurrence.From.Ticks).Date.AddHours(0).AddMinutes(0)
                        End If
                        ' Whole minutes from fromOccur to the master's Switchfrom time (seconds
                        ' dropped). The value is only logged.
                        Dim duration As Long = DateDiff(DateInterval.Minute, fromOccur, dTimeFrom)
                        Log.Debug($"Service_Appointment_GetForNow: MasterTimeDiff: " & duration)
                        ui_occurrence.From = ui_occurrence.From
                        ui_occurrence.To = ui_occurrence.To
                    End If

                    ui = EventToUserproperties(locEvent)

                    ' Events that EventToUserproperties does not map are skipped.
                    If ui Is Nothing Then
                        Continue For
                    End If
                    AppointmentList.Add(ui)
                Catch ex As Exception
                    gSettings.ErrorMessages.Add(ex.Message)
                    Log.Error($"Error EX - Try it slow..." & ex.Message)
                End Try
            Next
            Return AppointmentList
        Catch ex As Exception
            gSettings.ErrorMessages.Add(ex.Message)
            Log.Error($"Error EX - Try it slow..." & ex.Message)
        End Try
        Return AppointmentList
    End Function

End Class
