' Resolves users and groups for a customer from several sources: a directory lookup when
' connected, a cloud API or web service lookup otherwise, and per-customer JSON cache files.
' GetUserBysAmAccountName picks the source from the connection state and solution mode. Its cloud
' path runs through GetUserbyAPI, HandleUserNotInCache and FetchCIUserUser to build an OofUser.
' The cache readers are serialized by per-instance locks and key entries by lowercased mail. A
' shared customers table, loaded lazily from a file and keyed by domain, backs the GetCustomer
' lookups.
Imports galnetix.ActiveDirectory
Imports galnetix.Data.Models
Imports galnetix.Services
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public MustInherit Class UserFromAnyWhereBase
    Private Shared ReadOnly Log As CILogger = DirectCast(NLog.LogManager.GetCurrentClassLogger(GetType(CILogger)), CILogger)
    ''' <summary>
    ''' Per-instance user cache keyed by lowercased mail. AdUsersList fills it from Users_FromCache
    ''' when it is empty.
    ''' </summary>
    Private _AdUsersDict As New Dictionary(Of String, ADUser)
    ''' <summary>
    ''' Shared by all instances. It stays Nothing until the first GetCustomer call or
    ''' LoadCustomersTable, and is then reused without reloading. Keys are domains, so a customer
    ''' with several domains appears once per domain.
    ''' </summary>
    Private Shared _customers As Dictionary(Of String, Customer) = Nothing
    ''' <summary>
    ''' GetUserbyAPI returns Nothing whenever this is still Nothing.
    ''' </summary>
    Private myCustomer As Customer = Nothing

    Public Shared obj = New Object()
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Chooses the source by state. When ADConnected, it tries the directory lookup first and falls
    ''' back to the web service if that finds nothing. In cloud-only mode it tries the API (only if
    ''' verified), then the web service, and records a message when both miss. In every other case
    ''' it uses the web service alone. Any exception is rethrown as a new Exception that carries
    ''' only the message.
    ''' </summary>
    Public Function GetUserBysAmAccountName(sAmAccountNameOrEMail As String) As OofUser
        Dim myReturn As OofUser


        Dim ignore = sAmAccountNameOrEMail.ToLower.StartsWith("eink")


        Log.Debug("GetUserBysAmAccountName 1a")
        Try

            myReturn = Nothing

            If ADConnected Then
                Log.Debug("GetUserBysAmAccountName 1a")
                myReturn = myADcontroller.Get_UserBysAmAccountName(sAmAccountNameOrEMail)
                Log.Debug("GetUserBysAmAccountName 1b")
                If myReturn Is Nothing Then
                    Log.Debug("GetUserBysAmAccountName 1c")
                    Try
                        ' The web service client is created on first need and stored in gSettings,
                        ' so later lookups reuse the same instance.
                        If gSettings.cWS Is Nothing Then
                            gSettings.cWS = New clsWebService(gSettings.GlobalSettings, False)
                        End If
                        myReturn = gSettings.cWS.Get_GALUserBysAMAccountName(sAmAccountNameOrEMail)
                    Catch ex As Exception
                        Log.Error(ex.ToString)
                    End Try
                End If
            ElseIf gSettings.SolutionMode = clsSolutionMode.solutionModes.CloudOnly Then

                Log.Info("GetUserBysAmAccountName: " & sAmAccountNameOrEMail)
                ' One fixed address is replaced by another before any lookup, so both resolve to
                ' the same user.
                If sAmAccountNameOrEMail.ToLower = "anna-berg@customer.example" Then
                    sAmAccountNameOrEMail = "berg@customer.example"
                End If
                ' Without CIP verification the API is skipped, myReturn stays Nothing, and the web
                ' service lookup below runs instead.
                If gSettings.GlobalSettings.IsCIPVerified Then
                    myReturn = GetUserbyAPI(sAmAccountNameOrEMail)
                End If

                If myReturn Is Nothing Then
                    Log.Error("Cloudonlymode... Try to read user from Contacts: " & sAmAccountNameOrEMail)

                    If gSettings.cWS Is Nothing Then
                        gSettings.cWS = New clsWebService(gSettings.GlobalSettings, False)
                    End If
                    myReturn = gSettings.cWS.Get_GALUserBysAMAccountName(sAmAccountNameOrEMail)

                    If myReturn Is Nothing Then


                        Dim sGMsg As String = "Cloudonlymode... User or Group not found: " & sAmAccountNameOrEMail
                        Log.Error(sGMsg)
                        ' Besides the log, the message goes into gSettings.ErrorMessages so the
                        ' caller can report it.
                        gSettings.ErrorMessages.Add(sGMsg)
                    End If
                End If
            Else

                Log.Debug("GetUserBysAmAccountName 3a")

                If gSettings.cWS Is Nothing Then
                    gSettings.cWS = New clsWebService(gSettings.GlobalSettings, False)
                End If
                myReturn = gSettings.cWS.Get_GALUserBysAMAccountName(sAmAccountNameOrEMail)
            End If

        Catch ex As Exception
            Log.Debug("GetUserBysAmAccountName 4a")
            Throw New Exception(ex.Message)
        End Try

        Return myReturn
    End Function
    ''' <summary>
    ''' Loads from the cache file whenever the dictionary is empty, so an empty or unreadable cache
    ''' file is read again on each access. Any exception gives an empty list instead of propagating.
    ''' Each access builds a new list from the dictionary values.
    ''' </summary>
    Public ReadOnly Property AdUsersList As List(Of ADUser)
        Get
            Try
                If _AdUsersDict.Count = 0 Then
                    _AdUsersDict = Users_FromCache()

                End If
                Return _AdUsersDict.Values.ToList
            Catch ex As Exception
                Return New List(Of ADUser)
            End Try
        End Get

    End Property
    ''' <summary>
    ''' Separate locks let the user and group caches load at the same time, while each cache is read
    ''' by one thread at a time per instance.
    ''' </summary>
    Private _userCacheLocker As New Object
    Private _groupCacheLocker As New Object

    ''' <summary>
    ''' Reads the current customer's user cache file and returns users keyed by lowercased mail. If
    ''' the file cannot be read or parsed, a warning is logged and the result is empty. A bad entry
    ''' is skipped without logging.
    ''' </summary>
    Public Overridable Function Users_FromCache() As Dictionary(Of String, ADUser)
        SyncLock _userCacheLocker

            Dim myReturn As New Dictionary(Of String, ADUser)
            Dim json As String
            Try
                Log.Debug(String.Format("Read user cache..."))
                Dim UserCacheFileName As String = PathHelper.GetUsersCacheFileName(gSettings.GlobalSettings.CustomerID)
                Dim sWebCode As String = gSettings.GlobalSettings.CustomerID

                ' The customer ID may carry a leading "C". Only the numeric rest goes to
                ' GetJsonFromFile, so "C1234" becomes 1234. A non-numeric rest makes CInt throw,
                ' and the outer Catch then returns an empty dictionary.
                If sWebCode.StartsWith("C") Then
                    sWebCode = sWebCode.Substring(1)
                End If

                json = FileHelper.GetJsonFromFile(UserCacheFileName, CInt(sWebCode))

                ' The file must hold a JSON object with a "value" array, one element per user.
                Dim jsonO = CType(JsonConvert.DeserializeObject(json), JObject)


                For Each jUser As JToken In jsonO("value")

                    Try
                        Dim user = ADUser.GetUser(New JsonADSource(CType(jUser, JObject)))
                        Dim add As Boolean = True
                        If user Is Nothing Then add = False
                        If user IsNot Nothing AndAlso String.IsNullOrEmpty(user.Mail) Then
                        End If
                        If add Then
                            ' Add throws on a mail already present, and ToLower throws on a
                            ' Nothing mail. The inner Catch drops such an entry, so the first of
                            ' any duplicates is kept.
                            myReturn.Add(user.Mail.ToLower, user)
                        End If

                    Catch ex As Exception

                    End Try

                Next
                Log.Info("AdUsersList: " & CStr(myReturn.Count))
                Log.Debug(String.Format("Read usercache done..."))
            Catch ex As Exception
                Log.Warn(ex, "Failed to read ad users ")
            End Try
            Return myReturn
        End SyncLock
    End Function
    ''' <summary>
    ''' Holds one group entry as read from the groups cache file, before it is turned into an
    ''' ADUser.
    ''' </summary>
    Public Class CacheGroup
        Public Property Id As String
        Public Property Name As String
        Public Property EMail As String
        Public Property MailEnabled As Boolean
        Public Property SecurityEnabled As Boolean
    End Class

    ''' <summary>
    ''' Reads the current customer's groups cache file and returns groups keyed by lowercased mail.
    ''' Errors are logged at error level, and the groups collected before the failure are still
    ''' returned.
    ''' </summary>
    Public Overridable Function Groups_FromCache() As Dictionary(Of String, ADUser)

        SyncLock _groupCacheLocker
            Dim myReturn As New Dictionary(Of String, ADUser)

            Dim json As String
            Try
                Log.Debug(String.Format("Read group cache..."))
                Dim GroupCacheFileName As String = PathHelper.GetGroupsCacheFileName(gSettings.GlobalSettings.CustomerID)
                Dim sWebCode As String = gSettings.GlobalSettings.CustomerID
                If sWebCode.StartsWith("C") Then
                    sWebCode = sWebCode.Substring(1)
                End If

                json = FileHelper.GetJsonFromFile(GroupCacheFileName, CInt(sWebCode))

                Dim jsonO = CType(JsonConvert.DeserializeObject(json), JObject)

                ' The loop variable is typed JObject, so a non-object element in "value" throws
                ' outside the inner Try. Reading then stops, and the groups added so far are
                ' returned.
                For Each jGroup As JObject In jsonO("value")

                    Dim Cachegroup As CacheGroup

                    ' Entries carry their identifier in either "objectId" or "id", and "objectId"
                    ' wins when present. A missing "displayName" or "mail" makes ToString throw
                    ' here, outside the inner Try, which ends the whole read.
                    If jGroup("objectId") Is Nothing Then
                        Cachegroup = New CacheGroup() With {
                        .Id = jGroup("id").ToString,
                        .Name = jGroup("displayName").ToString,
                        .EMail = jGroup("mail").ToString,
                        .MailEnabled = CBool(jGroup("mailEnabled")),
                        .SecurityEnabled = CBool(jGroup("securityEnabled"))
                    }
                    Else
                        Cachegroup = New CacheGroup() With {
                        .Id = jGroup("objectId").ToString,
                        .Name = jGroup("displayName").ToString,
                        .EMail = jGroup("mail").ToString,
                        .MailEnabled = CBool(jGroup("mailEnabled")),
                        .SecurityEnabled = CBool(jGroup("securityEnabled"))
                    }
                    End If

                    Try
                        Dim group As ADUser
                        ' The group object is built from the cached mail, then its display name is
                        ' replaced with the cache's display name.
                        group = ADUser.GetUserFromGroup(Cachegroup.EMail)
                        group.DisplayName = Cachegroup.Name
                        Dim ign = group.DisplayName.ToLower.StartsWith("ein")
                        Dim add As Boolean = True
                        If group Is Nothing Then add = False
                        If group IsNot Nothing AndAlso String.IsNullOrEmpty(group.Mail) Then
                        End If
                        ' Duplicate mails are skipped before Add, so the first group with a given
                        ' mail is kept.
                        If myReturn.Keys.Contains(group.Mail.ToLower) Then add = False
                        If add Then myReturn.Add(group.Mail.ToLower, group)

                    Catch ex As Exception

                    End Try


                Next
            Catch ex As Exception
                Log.Error(ex)
            End Try
            Return myReturn
        End SyncLock
    End Function

    Private Function GetUserbyAPI(sMail As String) As OofUser
        Dim sImpersonateUser As String


        Dim sO As String = sMail
        If sMail.IndexOf("[") > -1 Then
            sImpersonateUser = sMail.Substring(sMail.IndexOf("[") + 1)
            sImpersonateUser = sImpersonateUser.Substring(0, sImpersonateUser.IndexOf("]"))
        Else
            sImpersonateUser = String.Empty
        End If
        If Not String.IsNullOrEmpty(sImpersonateUser) Then
            sMail = sImpersonateUser
        End If
        sMail = sMail.ToLower
        If myCustomer Is Nothing Then
            Log.Error("GetUserbyAPI: mycustomer is nothing! Mail: " & sMail)
            Return Nothing
        End If
        ' myRead starts as Nothing, so the cloud fetch in the following block runs on every call.
        Dim myRead As CIUser = Nothing

        If myRead Is Nothing Then
            Log.Info("CIUser is Nothing read from O365: " & sMail)
            Dim jsonuser = HandleUserNotInCache(sMail, myCustomer)
            ' A Nothing result here lets GetUserBysAmAccountName fall back to the web service.
            If jsonuser Is Nothing Then Return Nothing
            Log.Info("CIUser readed from O365: " & sMail)
            ' Re-parsing the token's text produces the JObject that FetchJsonUser expects.
            Dim CompareCIUser As JObject = CType(JsonConvert.DeserializeObject(jsonuser.ToString()), JObject)
            Dim sw2 = New Stopwatch()
            sw2.Start()
            Log.Info("FetchJsonUserUser1: " & sMail)
            Dim myret = CIUserHelper.FetchJsonUser(CompareCIUser, CISignSettings)
            sw2.Stop()
            Log.Info("FetchJsonUserUser1 sw: " & sw2.ElapsedTicks)
            myRead = myret

            Dim sMsg As String = "User not in Cache - get it from Azure: " & sMail
            Log.Debug(sMsg)
            gSettings.InfoMessages.Add(sMsg)
        End If

        Log.Info("FetchCIUserUser: " & sMail)
        ' The CIUser is copied into an OofUser. An empty Login is then filled with the mail, so
        ' callers always get a login value.
        Dim myOofUser As OofUser = FetchCIUserUser(myRead)
        Log.Info("FetchCIUserUser: done: " & sMail)

        If String.IsNullOrEmpty(myOofUser.Login) Then
            myOofUser.Login = myOofUser.Mail
        End If
        Return myOofUser
    End Function
    ''' <summary>
    ''' Scans for a WebCode that equals the argument and returns the first match, or Nothing. A
    ''' customer stored under several domains can be visited more than once, but the result is the
    ''' same.
    ''' </summary>
    Public Shared Function GetCustomer(webcode As String) As Customer
        If _customers Is Nothing Then
            _customers = LoadCustomersTable()
        End If
        For Each kvp As KeyValuePair(Of String, Customer) In _customers
            Select Case kvp.Value.WebCode
                Case webcode
                    Return kvp.Value
            End Select

        Next

        Return Nothing

    End Function
    ''' <summary>
    ''' Same scan as the WebCode overload, matching on Id instead.
    ''' </summary>
    Public Shared Function GetCustomer(CustomerId As Integer) As Customer
        If _customers Is Nothing Then
            _customers = LoadCustomersTable()
        End If
        For Each kvp As KeyValuePair(Of String, Customer) In _customers
            If kvp.Value.Id = CustomerId Then
                Return kvp.Value
            End If

        Next

        Return Nothing

    End Function
    Public Shared Function GetCustomerbyDomain(email As String) As Customer
        If _customers Is Nothing Then
            _customers = LoadCustomersTable()
        End If

        Dim domain As String = String.Empty
        Try
            domain = email.Substring(email.IndexOf("@") + 1)
        Catch ex As Exception
            Return Nothing
        End Try
        Dim allCustomersUsingThisDomain As New List(Of Customer)
        For Each customer As Customer In _customers.Values
            Dim customerHasThisDomain As Boolean = False
            ' This is a substring check, so a customer whose Domain only contains the text also
            ' becomes a candidate. A customer can also be added once for each of its domain keys
            ' and each matching user.
            If customer.Domain IsNot Nothing AndAlso customer.Domain.Contains(domain) Then
                allCustomersUsingThisDomain.Add(customer)
                customerHasThisDomain = True
            End If
            If Not customerHasThisDomain Then
                For Each user As UserBasicProfile In customer.Users
                    If user IsNot Nothing AndAlso user.Email.Contains(domain) Then
                        allCustomersUsingThisDomain.Add(customer)
                    End If
                Next
            End If

        Next

        Dim cCustomer As Customer = Nothing

        ' Candidates come from substring matches, so a candidate must also list the domain
        ' exactly, case-insensitively, in its ";"-separated Domain. For example, "ample.com"
        ' is a candidate for "example.com" but fails this check. If several candidates list
        ' the domain, the first one wins, as in the customers table.
        For Each customer As Customer In allCustomersUsingThisDomain
            If customer.Domain IsNot Nothing Then
                Dim aDomains() = customer.Domain.Split(CChar(";"))
                For i = 0 To aDomains.Length() - 1
                    If aDomains(i).ToLower = domain.ToLower Then
                        cCustomer = customer
                        Exit For
                    End If
                Next
            End If
            If cCustomer IsNot Nothing Then Exit For
        Next
        ' Fallback when no candidate lists the domain exactly. It takes the first candidate with a
        ' user whose email ends with "@" plus the domain, for example "@example.com". Unlike the
        ' step above, this comparison is case-sensitive.
        If cCustomer Is Nothing Then
            Dim sDomain As String = domain
            If Not sDomain.StartsWith("@") Then
                sDomain = "@" & domain
            End If


            For Each customer As Customer In allCustomersUsingThisDomain
                For Each user As UserBasicProfile In customer.Users
                    If user IsNot Nothing AndAlso user.Email.EndsWith(sDomain) Then
                        cCustomer = customer
                        Exit For
                    End If
                Next
                If cCustomer IsNot Nothing Then Exit For
            Next
        End If


        Return cCustomer

    End Function


    ''' <summary>
    ''' Builds a domain-to-customer map from the customers file, in file order. When two customers
    ''' share a domain, the first keeps it and the clash is logged. A repeat from the same Id is
    ''' ignored without logging. The result also replaces the shared table.
    ''' </summary>
    Public Shared Function LoadCustomersTable() As Dictionary(Of String, Customer)
        Dim len As List(Of Customer) = CType(JsonConvert.DeserializeObject(Of List(Of Customer))(FileUtils.ReadAllText(PathHelper.CustomersFile)), List(Of Customer))
        Dim customers As Dictionary(Of String, Customer) = New Dictionary(Of String, Customer)()

        For Each customer As Customer In len

            For Each domain As String In customer.GetDomainList()
                Dim customerid As Integer = customer.Id

                If Not customers.ContainsKey(domain) Then
                    customers.Add(domain, customer)
                Else
                    Dim richtigerCustomer As Customer = customers(domain)

                    If richtigerCustomer.Id <> customer.Id Then
                        Log.[Error]("domain {0} has been registered for customer {1} and {2}. This domain will be skipped for customer {2}", domain, richtigerCustomer.Id, customer.Id)
                    End If
                End If
            Next
        Next

        _customers = customers
        Return customers
    End Function
    ''' <summary>
    ''' Fetches one user as JSON. If the customer has a cloud app token registered, the request goes
    ''' through the web request page, and a response state of "error" (in any case) yields Nothing.
    ''' Otherwise a token is used directly: empty data or a request exception yields Nothing, while
    ''' a missing access_token throws a MissingMemberException that names the token file.
    ''' </summary>
    Public Shared Function HandleUserNotInCache(userNameOrEmail As String, myCustomer As Customer) As Newtonsoft.Json.Linq.JToken

        Dim json As Newtonsoft.Json.Linq.JToken = Nothing

        If myCustomer.MSGCloudAppTokenRegistered Then
            Log.Debug("Try to get user by Request.", System.Diagnostics.EventLogEntryType.Information)
            Dim sMessages As String = String.Empty
            Dim addManager As Boolean = False
            Dim addAssitent As Boolean = False

            Dim WebRequestPage As New WebRequestPage("ciazure", gSettings.GlobalSettings.CustomerID)

            Dim strReturn As RequestTypes.returnString = WebRequestPage.GetCIUserFull(userNameOrEmail, sMessages, addManager, addAssitent)
            If strReturn.responseState.ToLower <> "error" Then
                Dim jsonO As Newtonsoft.Json.Linq.JToken = Newtonsoft.Json.Linq.JToken.Parse(CType(strReturn.returnValue, String))
                json = jsonO
            End If

        Else

            Dim apiClient As MicrosoftApi = MicrosoftApiService.GetMicrosoftApi(myCustomer)

            Dim token As JObject = MicrosoftApiService.GetToken(myCustomer)
            If token IsNot Nothing AndAlso Not String.IsNullOrEmpty(CType(token("access_token"), String)) Then
                Try
                    Dim data As String = CType(apiClient.RequestUserJson(CType(token("access_token"), String), userNameOrEmail, True), String)

                    If Not String.IsNullOrEmpty(data) Then
                        Dim o As JObject = Newtonsoft.Json.JsonConvert.DeserializeObject(Of JObject)(data)
                        json = Newtonsoft.Json.Linq.JToken.Parse(data)
                    Else
                        Log.Warn("Did not received value from azure at request for user: " & userNameOrEmail)
                    End If
                Catch ex As Exception
                    Log.Error(ex, String.Format("Error occured while trying to request user with filter: {0} from azure", userNameOrEmail))
                End Try
            Else
                Dim tokenfn As String = MicrosoftApiService.GetTokenFileName(myCustomer)
                Throw New MissingMemberException("There is no access_token value in token object from file " & tokenfn)
            End If
        End If
        Return json
    End Function

    ''' <summary>
    ''' Copies every field of the CIUser into a new OofUser, then derives InfoArr, xData and
    ''' OurDisplayName from the copied values.
    ''' </summary>
    Public Shared Function FetchCIUserUser(item As CIUser) As OofUser
        Dim user As New OofUser(item.Mail)

        user.givenName = item.givenName
        user.initials = item.initials
        user.sn = item.sn
        user.DisplayName = item.DisplayName
        user.Description = item.Description
        user.PhysicalDeliveryOfficeName = item.PhysicalDeliveryOfficeName

        ' Phone/Notes
        user.TelephoneNumber = item.TelephoneNumber
        user.otherTelephone = item.otherTelephone
        user.Mail = item.Mail

        user.MailNickName = item.MailNickName
        ' Web page
        user.wWWHomepage = item.wWWHomepage
        user.url = item.url

        ' Address
        user.streetAdress = item.streetAdress
        user.postOfficeBox = item.postOfficeBox
        user.l = item.l
        user.st = item.st
        user.postalCode = item.postalCode
        user.CO = item.CO

        user.UserPrincipalName = item.UserPrincipalName
        user.Login = item.Login
        user.logonWorkstations = item.logonWorkstations
        user.profilePath = item.profilePath
        user.scriptPath = item.scriptPath
        user.homeDirectory = item.homeDirectory
        user.homeDrive = item.homeDrive

        user.homePhone = item.homePhone
        user.otherHomePhone = item.otherHomePhone
        user.pager = item.pager
        user.otherPager = item.otherPager
        user.mobile = item.mobile
        user.otherMobile = item.otherMobile
        user.FacsimileTelephoneNumber = item.FacsimileTelephoneNumber
        user.otherFacsimileTelephoneNumber = item.otherFacsimileTelephoneNumber
        user.ipPhone = item.ipPhone
        user.otherIpPhone = item.otherIpPhone

        user.info = item.info
        ' Info is split into lines, and ReDim to index 9 fixes the array at exactly ten entries.
        ' Three lines leave entries 3 to 9 as empty strings, and twelve lines lose the last two.
        user.InfoArr = Split(user.info, Environment.NewLine)
        ReDim Preserve user.InfoArr(9)

        For i As Integer = 0 To 9
            If user.InfoArr(i) Is Nothing Then user.InfoArr(i) = String.Empty
        Next
        user.title = item.title

        user.preferredLanguage = item.preferredLanguage
        ' Organization
        user.department = item.department
        user.company = item.company
        user.manager = item.manager
        user.cn = item.cn
        user.DistinguishedName = item.DistinguishedName

        user.personalTitle = item.personalTitle            'Anrede (maps to personalTitle in AD)

        user.extensionName = item.extensionName           'Namenszusatz (maps to extensionName in AD)


        ' Only xData indexes 1 to 15 are copied. Any entry that fails to read or convert becomes
        ' an empty string.
        For i As Integer = 1 To 15
            Try
                user.xData(i) = CStr(item.xData(i))
            Catch ex As Exception
                user.xData(i) = String.Empty
            End Try

        Next

        user.MemberOf = item.MemberOf

        ' buildOurDisplayname sets user.OurDisplayName itself, then this assignment overwrites it
        ' with the returned text that includes the mail.
        user.OurDisplayName = buildOurDisplayname(user)
        Return user
    End Function

    Public Shared Function buildOurDisplayname(user As OofUser) As String
        If Not String.IsNullOrEmpty(user.sn) Then
            user.OurDisplayName = user.sn.Trim
        End If
        If Not String.IsNullOrEmpty(user.givenName) Then
            user.OurDisplayName = user.OurDisplayName & CStr(IIf(String.IsNullOrEmpty(user.sn), "", ", ")) & user.givenName.Trim
        End If

        If String.IsNullOrEmpty(user.OurDisplayName) Then
            user.OurDisplayName = user.DisplayName
        End If


        Return user.OurDisplayName & " [" & user.Mail & "]"

    End Function
    ''' <summary>
    ''' Returns the cached users whose MemberOf holds an entry equal to the group name, ignoring
    ''' case. Exit For adds each user at most once.
    ''' </summary>
    Public Function GetAzureUsersFromGroup(sGroupNameOrMail As String) As List(Of OofUser)
        Dim myReturn As New List(Of OofUser)
        Try
            If AdUsersList.Count = 0 Then
                Users_FromCache()
            End If
            ' Each access to AdUsersList builds a new list from the cache, so this loop rebuilds
            ' it on every iteration.
            For i = 0 To AdUsersList.Count - 1
                Dim ig = AdUsersList(i)
                For j = 0 To ig.MemberOf.Count - 1
                    If ig.MemberOf.ElementAtOrDefault(j).ToLower = sGroupNameOrMail.ToLower Then
                        Dim cU As OofUser = FetchCIUserUser(ig.ToCIUser(CISignSettings))
                        myReturn.Add(cU)
                        Exit For
                    End If
                Next

            Next
        Catch ex As Exception
            ' Rethrown with only the message, as in GetUserBysAmAccountName.
            Throw New Exception(ex.Message)
        End Try
        Return myReturn
    End Function
End Class
