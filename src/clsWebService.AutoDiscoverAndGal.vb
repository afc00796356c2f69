' Finds the Exchange Web Services endpoint for a mailbox, checks that it can be reached, and
' searches the address book through Exchange. LogOnAnotherMailBoxWebAuthenticate builds a default
' EWS URL from settings. In multi-server mode it replaces that URL with an Autodiscover result:
' GetAutoDiscoverOutlookInfoICred is used when ADConnected is set, and
' GetAutoDiscoverOutlookInfoNWCred is used otherwise. The NWCred path may fall back to
' GetOffice365Server and then adds a "|iscloud" suffix, which the caller strips before setting
' IsCloudUser. The chosen URL is stored in CurrentServer and tested with a FindItem call.
' GetGALUsers depends on InitServiceMailbox having set myServiceService.
Imports Independentsoft.Exchange
Imports Independentsoft.Exchange.Autodiscover
Imports NLog
Imports System.Net.Mail
Imports System.ServiceModel
Imports System.Web
Imports System.Net

Partial Public Class clsWebService

    ''' <summary>
    ''' Returns True only if a FindItem call against sMailbox's inbox succeeds with the resolved URL
    ''' and the caller's credentials. AutodiscoverException and WebException are logged and rethrown
    ''' as plain Exceptions that carry only the message. Other exception types propagate unchanged.
    ''' </summary>
    Function LogOnAnotherMailBoxWebAuthenticate(ByVal sUser As String, ByVal sPass As String, ByVal sDomain As String, ByVal sMailbox As String) As Boolean
        Try
            Dim myCredential As System.Net.NetworkCredential = Nothing
            ' The domain-qualified NetworkCredential is used only when sDomain is non-empty. A
            ' null or empty domain gives a user/password credential.
            If Not String.IsNullOrEmpty(sDomain) Then
                myCredential = New System.Net.NetworkCredential(sUser, sPass, sDomain)
            Else
                myCredential = New System.Net.NetworkCredential(sUser, sPass)
            End If

            ' serverFrom is read after the fallback below, so an empty ExchangeServer is replaced
            ' by EWSServerUrl before this call uses it.
            If String.IsNullOrEmpty(gSettings.GlobalSettings.ExchangeServer) Then
                gSettings.GlobalSettings.ExchangeServer = gSettings.GlobalSettings.EWSServerUrl
            End If
            Dim serverFrom As String = gSettings.GlobalSettings.ExchangeServer

            Dim getURL As String = String.Empty
            getURL = IIf(gSettings.GlobalSettings.UseSSL2010, "https", "http") & "://" & serverFrom & "/ews/Exchange.asmx"
            ' With INI_NoExchange set, the host becomes INI_CloudServerServer, but the scheme
            ' still comes from UseSSL2010. The Autodiscover steps below still receive serverFrom,
            ' not this host.
            If mySettingsOof.INI_NoExchange Then
                getURL = IIf(gSettings.GlobalSettings.UseSSL2010, "https", "http") & "://" & mySettingsOof.INI_CloudServerServer & "/ews/Exchange.asmx"
            End If


            Log.Debug("LogOnAnotherMailBoxWebAuthenticate - NWCRED URL Exchange: " & getURL)

            ' Without MultiServer, the URL built above is used as is and no Autodiscover request
            ' is made.
            If gSettings.GlobalSettings.MultiServer Then
                Try
                    ' On the AD-connected path the caller's credential is used, and a null or
                    ' empty Autodiscover result leaves getURL unchanged. IsCloudUser is not
                    ' touched on this path.
                    If ADConnected Then
                        Dim sADUrl As String = GetAutoDiscoverOutlookInfoICred(myCredential, serverFrom, sMailbox)
                        If Not String.IsNullOrEmpty(sADUrl) Then
                            getURL = sADUrl
                        End If
                    Else
                        ' The first cloud guess comes from the default URL's host. A "|iscloud"
                        ' suffix from the lookup below can only turn it on, never off.
                        Dim IsCloud As Boolean = False
                        If getURL.ToLower.Contains("outlook.office") Then
                            IsCloud = True
                        End If

                        If getURL.ToLower.Contains("partner.outlook.cn") Then
                            IsCloud = True
                        End If

                        ' This lookup authenticates with the account stored in gSettings, not with
                        ' sUser/sPass. Those caller credentials are still the ones used for the
                        ' final FindItem test.
                        Dim MyCredential_act As System.Net.NetworkCredential = Nothing
                        ' Stores an empty string in the shared setting so that later readers of
                        ' Domain never see Nothing.
                        If gSettings.GlobalSettings.Domain Is Nothing Then
                            gSettings.GlobalSettings.Domain = String.Empty
                        End If

                        If Not String.IsNullOrEmpty(gSettings.GlobalSettings.Domain) Then
                            MyCredential_act = New System.Net.NetworkCredential(gSettings.GlobalSettings.User, gSettings.GlobalSettings.Password, gSettings.GlobalSettings.Domain)
                        Else
                            MyCredential_act = New System.Net.NetworkCredential(gSettings.GlobalSettings.User, gSettings.GlobalSettings.Password)
                        End If

                        Dim strItemName As String = GetAutoDiscoverOutlookInfoNWCred(MyCredential_act, serverFrom, sMailbox)
                        If Not String.IsNullOrEmpty(strItemName) Then
                            ' The suffix check is case-insensitive. The suffix is removed before
                            ' the value becomes getURL, so it never reaches the Service
                            ' constructor.
                            If strItemName.ToLower.EndsWith("|iscloud") Then
                                IsCloud = True
                            End If

                            strItemName = strItemName.Replace("|iscloud", "")

                            getURL = strItemName
                        End If

                        ' IsCloudUser is written on the shared selected user, so it can only be
                        ' set when one has already been chosen.
                        If gSettings.mySelected_user IsNot Nothing Then
                            Log.Error("LogOnAnotherMailBoxWebAuthenticate - LogOnAnotherMailBoxWithDefCred - SET IsCloudUser (NEW): " & IsCloud)
                            gSettings.mySelected_user.IsCloudUser = IsCloud
                        Else
                            Log.Error("LogOnAnotherMailBoxWithDefCred - mySelectedUser is NOTHING. Can't set IsCloudUser")
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If
            ' CurrentServer is assigned before the connectivity test, so it holds this URL even
            ' when the test below throws.
            CurrentServer = getURL

            ' The query below only probes the connection. Its result is ignored, and success
            ' depends only on FindItem not throwing.
            Dim myService As Independentsoft.Exchange.Service = New Independentsoft.Exchange.Service(getURL, myCredential)

            ' The subject filter uses a fixed phrase to keep the probe narrow. Whether anything
            ' matches does not affect the return value.
            Dim searchphrase As String = "citest"
            Dim filter As New IsEqualTo(ItemPropertyPath.Subject, searchphrase)
            Dim mailbox As New Independentsoft.Exchange.Mailbox(sMailbox)
            Dim inbox As New StandardFolderId(StandardFolder.Inbox, mailbox)
            myService.FindItem(inbox, AppointmentPropertyPath.AllPropertyPaths, filter)

            Return True
        Catch ex As Independentsoft.Exchange.Autodiscover.AutodiscoverException
            Log.Error("LogOnAnotherMailBoxWebAuthenticate ADE: " & ex.Message)
            Throw New Exception(ex.Message.ToString)
        Catch ex As System.Net.WebException
            Log.Error("LogOnAnotherMailBoxWebAuthenticate WE: " & ex.Message)
            Throw New Exception(ex.Message.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns an EWS URL for mailbox, a cloud server with "|iscloud" appended, String.Empty when a
    ''' provider was found but had no Exchange protocol, or Nothing. The on-premises Outlook
    ''' provider is queried first. A "redirectAddr" answer, or a missing provider while cloud
    ''' settings are present, switches to the cloud lookup in GetOffice365Server.
    ''' </summary>
    Private Function GetAutoDiscoverOutlookInfoNWCred(credential As System.Net.NetworkCredential, server As String, ByVal mailbox As String) As String
        Log.Debug("---Autodiscover Outlook START GetAutoDiscoverOutlookInfoNWCred --- Server: " & server & " --- Mailbox: " & mailbox)
        Dim sAutoDiscoverServer As String = String.Empty
        Dim autodiscoverService As AutodiscoverService = Nothing
        ' Keeps the address as passed in, because mailbox may be replaced by a redirect address
        ' below and the cloud lookup retries with this original.
        Dim toMailbox As String = mailbox

        Dim outlookProvider As OutlookProvider = Nothing


        If NoActiveDirectory = False Then
            Dim autoDiscUrl As String = System.String.Format("https://{0}/autodiscover/autodiscover.xml", server)

            If Not autoDiscUrl.Contains("outlook.office365.com") Then
                Log.Debug("clsWebservice->GetAutoDiscoverOutlookInfoNWCred - AutoDiscURL: " & autoDiscUrl)

                autodiscoverService = New AutodiscoverService(autoDiscUrl, credential)
                Try
                    Log.Debug("clsWebservice->GetAutoDiscoverOutlookInfoNWCred - get AutodiscoverOutlookProvider for Mailbox: " & mailbox)
                    ' A failure here is logged and added to gSettings.ErrorMessages instead of
                    ' being thrown, and outlookProvider stays Nothing.
                    outlookProvider = autodiscoverService.AutodiscoverOutlookProvider(mailbox)
                Catch ex As Exception
                    Dim sErr As String = "clsWebservice->GetAutoDiscoverOutlookInfoNWCred - Exception in get AutodiscoverOutlookProvider: " & ex.Message & " " & mailbox
                    Log.Error(sErr)
                    gSettings.ErrorMessages.Add(sErr)
                End Try

                If outlookProvider IsNot Nothing Then
                    Log.Debug("outlookProvider Action: " & outlookProvider.Account.Action)
                    Log.Debug("outlookProvider RedirectEmailAddress: " & outlookProvider.Account.RedirectEmailAddress)
                    Log.Debug("outlookProvider RedirectUrl: " & outlookProvider.Account.RedirectUrl)
                End If
            End If

        End If

        ' The action is compared in lower case on both sides, so any casing of "redirectAddr"
        ' matches. autodiscoverService is non-null here because a provider can only come from the
        ' block above.
        If outlookProvider IsNot Nothing AndAlso outlookProvider.Account.Action.ToLower = "redirectAddr".ToLower Then

            Log.Debug("redirect clsWebservice->GetAutoDiscoverOutlookInfoNWCred - get AutodiscoverOutlookProvider for Mailbox: " & outlookProvider.Account.RedirectEmailAddress)
            Try
                Log.Debug("redirect clsWebservice->GetAutoDiscoverOutlookInfoNWCred - get AutodiscoverOutlookProvider for Mailbox: " & outlookProvider.Account.RedirectEmailAddress)
                Dim sRedirectAddress As String = outlookProvider.Account.RedirectEmailAddress
                ' If this second query throws, outlookProvider keeps the first response and
                ' mailbox keeps its old value.
                outlookProvider = autodiscoverService.AutodiscoverOutlookProvider(sRedirectAddress)
                ' mailbox becomes the RedirectEmailAddress of the first response. It is set only
                ' when the re-query succeeds.
                mailbox = sRedirectAddress
            Catch ex As Exception
                Log.Debug("redirect ERROR: clsWebservice->GetAutoDiscoverOutlookInfoNWCred - Exception in get AutodiscoverOutlookProvider: " & ex.ToString)
            End Try


            ' Whatever the re-query returned, this branch always ends in the cloud lookup and
            ' returns from there.
            Log.Debug("redirect clsWebservice->GetAutoDiscoverOutlookInfoNWCred - AutodiscoverOutlookProvider is Nothing, check Office365Server")
            Dim Office365Server As String = String.Empty

            ' The cloud credentials are the INI cloud user and password after passing through
            ' CryptEncrypt.PassWord_EnCrypt.
            Dim _crypt As New CryptEncrypt
            Dim sUser As String = _crypt.PassWord_EnCrypt(mySettingsOof.INI_CloudServerUser)
            Dim sPass As String = _crypt.PassWord_EnCrypt(mySettingsOof.INI_CloudServerPass)

            Dim credO365 As New NetworkCredential(sUser, sPass)
            ' GetOffice365Server throws a plain Exception when the Autodiscover response carries a
            ' non-zero error code. In that case the lookup is repeated once with the original
            ' address in toMailbox.
            Try
                Office365Server = GetOffice365Server("https://autodiscover-s.outlook.com/Autodiscover/Autodiscover.xml", credO365, mailbox)
            Catch ex As Exception
                Office365Server = GetOffice365Server("https://autodiscover-s.outlook.com/Autodiscover/Autodiscover.xml", credO365, toMailbox)
            End Try

            ' A Nothing result from the first endpoint leads to a second try at the .de
            ' Autodiscover endpoint with the same credentials and mailbox.
            If Office365Server Is Nothing Then
                Office365Server = GetOffice365Server("https://autodiscover-s.outlook.de/Autodiscover/Autodiscover.xml", credO365, mailbox)
            End If

            ' A found server gets the "|iscloud" suffix. Otherwise the stored
            ' INI_CloudServerServer value is returned with the suffix, and Nothing is returned
            ' only when that setting is empty too.
            If Office365Server IsNot Nothing Then
                Log.Debug("redirect clsWebservice->GetAutoDiscoverOutlookInfoNWCred - Return: " & Office365Server & "|iscloud")
                Return Office365Server & "|iscloud"
            Else
                Log.Debug("redirect clsWebservice->GetAutoDiscoverOutlookInfoNWCred - Return: AutoDiscoverServer is Nothing - Use Settings")
                If Not String.IsNullOrEmpty(mySettingsOof.INI_CloudServerServer) Then
                    Return mySettingsOof.INI_CloudServerServer & "|iscloud"
                Else
                    Return Nothing
                End If
            End If
        Else
            Try
                ' Cloud handling is on when INI_CloudMode is set, or when the processed cloud user
                ' name is non-empty.
                Dim iscloud As Boolean = mySettingsOof.INI_CloudMode
                Dim _crypt As New CryptEncrypt
                Dim sUser As String = _crypt.PassWord_EnCrypt(mySettingsOof.INI_CloudServerUser)
                If iscloud = False Then
                    If Not String.IsNullOrEmpty(sUser) Then iscloud = True
                End If

                ' The cloud fallback runs only when no on-premises provider was obtained. If there
                ' is no provider and cloud handling is off, the code falls through and returns
                ' String.Empty.
                If outlookProvider Is Nothing Then
                    If iscloud Then

                        Log.Debug("clsWebservice->GetAutoDiscoverOutlookInfoNWCred - AutodiscoverOutlookProvider is Nothing, check Office365Server")
                        Dim Office365Server As String = String.Empty

                        Dim sPass As String = _crypt.PassWord_EnCrypt(mySettingsOof.INI_CloudServerPass)

                        Dim credO365 As New NetworkCredential(sUser, sPass)
                        ' Same order as the redirect branch, .com first and then .de, but without
                        ' the retry that uses the original address.
                        Office365Server = GetOffice365Server("https://autodiscover-s.outlook.com/Autodiscover/Autodiscover.xml", credO365, mailbox)
                        If Office365Server Is Nothing Then
                            Office365Server = GetOffice365Server("https://autodiscover-s.outlook.de/Autodiscover/Autodiscover.xml", credO365, mailbox)
                        End If

                        If Office365Server IsNot Nothing Then
                            Log.Debug("clsWebservice->GetAutoDiscoverOutlookInfoNWCred - Return: " & Office365Server & "|iscloud")
                            Return Office365Server & "|iscloud"
                        Else
                            Log.Debug("clsWebservice->GetAutoDiscoverOutlookInfoNWCred - Return: AutoDiscoverServer is Nothing")
                            If Not String.IsNullOrEmpty(mySettingsOof.INI_CloudServerServer) Then
                                Return mySettingsOof.INI_CloudServerServer & "|iscloud"
                            Else
                                Return Nothing
                            End If
                        End If
                    End If
                End If


                ' From here on, the user data and most protocol fields are only logged, as
                ' diagnostics.
                If outlookProvider IsNot Nothing AndAlso outlookProvider.User IsNot Nothing Then
                    Dim Usr As Independentsoft.Exchange.Autodiscover.User = outlookProvider.User
                    Log.Debug("DisplayName = " & Usr.DisplayName)
                    Log.Debug("DeploymentId = " & Usr.DeploymentId)
                    Log.Debug("LegacyDN = " & Usr.LegacyDN)
                End If

                If outlookProvider IsNot Nothing AndAlso outlookProvider.Account IsNot Nothing Then
                    Dim account As Independentsoft.Exchange.Autodiscover.Account = outlookProvider.Account
                    Dim ewsp As ExchangeProtocol = account.ExchangeProtocol
                    Dim wp As WebProtocol = account.WebProtocol

                    If ewsp IsNot Nothing Then
                        Log.Trace("Server = " & ewsp.Server)
                        Log.Trace("ServerDN = " & ewsp.ServerDN)
                        Log.Trace("ServerVersion = " & ewsp.ServerVersion)
                        Log.Trace("ActiveDirectory = " & ewsp.ActiveDirectory)
                        Log.Trace("AuthenticationPackage = " & ewsp.AuthenticationPackage)
                        Log.Trace("MailboxDatabaseLegacyDN = " & ewsp.MailboxDatabaseLegacyDN)
                        Log.Trace("AvailabilityServiceUrl = " & ewsp.AvailabilityServiceUrl)
                        ' ExchangeWebServiceUrl is the only value taken from the provider. Without
                        ' an Exchange protocol, sAutoDiscoverServer stays String.Empty, and the
                        ' caller treats that as no result.
                        sAutoDiscoverServer = ewsp.ExchangeWebServiceUrl
                        Log.Debug("ExchangeWebServiceUrl = " & ewsp.ExchangeWebServiceUrl)
                        Log.Trace("OfflineAddressBookUrl = " & ewsp.OfflineAddressBookUrl)
                        Log.Trace("OutOfOfficeUrl = " & ewsp.OutOfOfficeUrl)
                        Log.Trace("UnifiedMessagingServiceUrl = " & ewsp.UnifiedMessagingServiceUrl)
                    End If

                    ' The internal and external OWA URLs and their authentication methods are
                    ' written to the log only and do not affect the return value.
                    If wp IsNot Nothing Then
                        If wp.InternalAccess IsNot Nothing Then
                            Dim intaccess As System.Collections.Generic.IList(Of Independentsoft.Exchange.Autodiscover.OutlookWebAccessUrl) = wp.InternalAccess.OutlookWebAccessUrls
                            For intx As Integer = 0 To intaccess.Count - 1
                                Log.Debug("OWA Url = " & intaccess.Item(intx).Url)
                                For inta As Integer = 0 To intaccess.Item(intx).AuthenticationMethods.Count - 1
                                    Log.Debug("OWA Authentication = " & intaccess.Item(intx).AuthenticationMethods.Item(inta).ToString())
                                Next
                            Next
                        End If
                        If wp.ExternalAccess IsNot Nothing Then
                            Dim intaccess As System.Collections.Generic.IList(Of Independentsoft.Exchange.Autodiscover.OutlookWebAccessUrl) = wp.ExternalAccess.OutlookWebAccessUrls
                            For intx As Integer = 0 To intaccess.Count - 1
                                Log.Debug("OWA Url = " & intaccess.Item(intx).Url)
                                For inta As Integer = 0 To intaccess.Item(intx).AuthenticationMethods.Count - 1
                                    Log.Debug("OWA Authentication = " & intaccess.Item(intx).AuthenticationMethods.Item(inta).ToString())
                                Next
                            Next
                        End If
                    End If

                End If

                Log.Debug("---Autodiscover Outlook END --- Return value: " & sAutoDiscoverServer)
                Return sAutoDiscoverServer
            Catch ex As Independentsoft.Exchange.Autodiscover.AutodiscoverException
                Log.Error("LogOnAnotherMailBoxWebAuthenticate ADE: " & ex.Message)
                Throw New Exception(ex.Message.ToString)
            Catch ex As System.Net.WebException
                Log.Error("LogOnAnotherMailBoxWebAuthenticate WE: " & ex.Message)
                Throw New Exception(ex.Message.ToString)
            End Try
        End If

    End Function

    ''' <summary>
    ''' Asks a cloud Autodiscover endpoint only for the ExternalEwsUrl setting, using the
    ''' Exchange2016 request version. It returns the setting's value when it is present. It returns
    ''' the fixed Office 365 EWS URL when the request itself failed. It returns Nothing when there
    ''' is no user response or no setting, or after a ServiceRequestException or WebException. It
    ''' throws when the first user response has a non-zero error code.
    ''' </summary>
    Private Function GetOffice365Server(ByVal sAutodiscoverUrl As String, ByVal credential As System.Net.NetworkCredential, mailbox As String) As String
        Log.Debug("GetOffice365Server " & sAutodiscoverUrl)
        Dim autodiscoverService As New AutodiscoverService(sAutodiscoverUrl, credential) With {
                    .RequestServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2016
                    }
        Log.Debug("GetOffice365Server 1")
        ' Redirects are not followed automatically. A redirect answer therefore shows up in
        ' RedirectTarget, which is only logged below.
        autodiscoverService.AllowAutoRedirect = False
        Log.Debug("GetOffice365Server 2")
        Try
            Dim userSettingsToUse As New System.Collections.Generic.List(Of Independentsoft.Exchange.Autodiscover.UserSettingName)
            Log.Debug("GetOffice365Server 3")
            userSettingsToUse.Add(Independentsoft.Exchange.Autodiscover.UserSettingName.ExternalEwsUrl)

            Log.Debug("GetOffice365Server 4")
            Dim getUserSettingsResponse As Independentsoft.Exchange.Autodiscover.GetUserSettingsResponse = Nothing
            ' Every exception from GetUserSettings is swallowed here and leaves the response as
            ' Nothing. For example, a rejected login ends at the fixed URL below rather than at
            ' Nothing.
            Try
                getUserSettingsResponse = autodiscoverService.GetUserSettings(mailbox, userSettingsToUse)
            Catch ex As Exception
                Log.Error("GetOffice365Server Getusersettings: " & ex.Message)
            End Try

            Log.Debug("GetOffice365Server 5")
            If getUserSettingsResponse IsNot Nothing Then
                ' Only the first user response is examined, because a single mailbox is requested.
                ' An empty list skips straight to the final Return Nothing.
                If getUserSettingsResponse.UserResponses.Count > 0 Then
                    Log.Debug("GetOffice365Server 6 - Errorcode:" & getUserSettingsResponse.UserResponses(0).ErrorCode)
                    Log.Debug("GetOffice365Server 6 - ErrorMessage:" & getUserSettingsResponse.UserResponses(0).ErrorMessage)
                    Log.Debug("GetOffice365Server 6 - RedirectTarget:" & getUserSettingsResponse.UserResponses(0).RedirectTarget)
                    Log.Debug("GetOffice365Server 6 - Usersettings:" & DirectCast(getUserSettingsResponse.UserResponses(0).UserSettings, Independentsoft.Exchange.Autodiscover.UserSettingCollection).ToString)
                    ' The exception built here is a plain Exception, which neither handler below
                    ' catches. It therefore reaches the caller, which uses it to decide whether to
                    ' retry.
                    If getUserSettingsResponse.UserResponses(0).ErrorCode <> 0 Then
                        Log.Debug("GetOffice365Server 7")
                        Throw New Exception(getUserSettingsResponse.UserResponses(0).ErrorCode.ToString)
                    Else

                        Dim ur As Independentsoft.Exchange.Autodiscover.UserResponse = getUserSettingsResponse.UserResponses(0)
                        Log.Debug("GetOffice365Server 8")

                        ' The setting is looked up by name in the response collection. A null
                        ' lookup result falls through to Return Nothing.
                        Dim usersetting As Independentsoft.Exchange.Autodiscover.UserSetting = ur.UserSettings(Independentsoft.Exchange.Autodiscover.UserSettingName.ExternalEwsUrl)
                        Log.Debug("GetOffice365Server 9")
                        If usersetting IsNot Nothing Then
                            Log.Debug("GetOffice365Server 10")
                            Log.Debug("ExternalEwsUrl=" & usersetting.Value)
                            Return usersetting.Value
                        End If
                    End If
                End If
            Else
                Log.Error("MANUALLY ExternalEwsUrl=https://outlook.office365.com/EWS/Exchange.asmx")
                Return "https://outlook.office365.com/EWS/Exchange.asmx"
            End If
            Log.Debug("GetOffice365Server 11")
        Catch ex As Independentsoft.Exchange.ServiceRequestException
            Log.Error("GetOffice365Server SRE: " & ex.Message)
        Catch ex As System.Net.WebException
            Log.Error("GetOffice365Server WE: " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the Outlook provider from the server's Autodiscover XML using any ICredentials. It
    ''' returns the ExchangeWebServiceUrl, or String.Empty when there is no Exchange protocol.
    ''' Unlike GetAutoDiscoverOutlookInfoNWCred, it has no redirect handling, no cloud fallback and
    ''' no "|iscloud" suffix.
    ''' </summary>
    Private Function GetAutoDiscoverOutlookInfoICred(credential As System.Net.ICredentials, Server As String, ByVal mailbox As String) As String
        Log.Debug("---Autodiscover Outlook START GetAutoDiscoverOutlookInfoICred ---")
        Dim sAutoDiscoverServer As String = String.Empty
        Dim autoDiscUrl As String = System.String.Format("https://{0}/autodiscover/autodiscover.xml", Server)

        Log.Debug("clsWebservice->GetAutoDiscoverOutlookInfoICred - AutoDiscURL: " & autoDiscUrl)
        Dim autodiscoverService As AutodiscoverService = New AutodiscoverService(autoDiscUrl, credential)
        Try
            Log.Debug("clsWebservice->GetAutoDiscoverOutlookInfoICred - get AutodiscoverOutlookProvider for Mailbox: " & mailbox)
            ' Exceptions other than AutodiscoverException and WebException are not caught here and
            ' reach LogOnAnotherMailBoxWebAuthenticate, which discards them in its multi-server
            ' handler.
            Dim outlookProvider As OutlookProvider = autodiscoverService.AutodiscoverOutlookProvider(mailbox)

            If outlookProvider IsNot Nothing AndAlso outlookProvider.User IsNot Nothing Then
                Dim Usr As Independentsoft.Exchange.Autodiscover.User = outlookProvider.User
                Log.Debug("DisplayName = " & Usr.DisplayName)
                Log.Debug("DeploymentId = " & Usr.DeploymentId)
                Log.Debug("LegacyDN = " & Usr.LegacyDN)
            End If

            If outlookProvider IsNot Nothing AndAlso outlookProvider.Account IsNot Nothing Then
                Dim account As Independentsoft.Exchange.Autodiscover.Account = outlookProvider.Account
                Dim ewsp As ExchangeProtocol = account.ExchangeProtocol
                Dim wp As WebProtocol = account.WebProtocol

                If ewsp IsNot Nothing Then
                    Log.Debug("Server = " & ewsp.Server)
                    Log.Debug("ServerDN = " & ewsp.ServerDN)
                    Log.Debug("ServerVersion = " & ewsp.ServerVersion)
                    Log.Debug("ActiveDirectory = " & ewsp.ActiveDirectory)
                    Log.Debug("AuthenticationPackage = " & ewsp.AuthenticationPackage)
                    Log.Debug("MailboxDatabaseLegacyDN = " & ewsp.MailboxDatabaseLegacyDN)
                    Log.Debug("AvailabilityServiceUrl = " & ewsp.AvailabilityServiceUrl)
                    sAutoDiscoverServer = ewsp.ExchangeWebServiceUrl
                    Log.Debug("ExchangeWebServiceUrl = " & ewsp.ExchangeWebServiceUrl)
                    Log.Debug("OfflineAddressBookUrl = " & ewsp.OfflineAddressBookUrl)
                    Log.Debug("OutOfOfficeUrl = " & ewsp.OutOfOfficeUrl)
                    Log.Debug("UnifiedMessagingServiceUrl = " & ewsp.UnifiedMessagingServiceUrl)
                End If

                If wp IsNot Nothing Then
                    If wp.InternalAccess IsNot Nothing Then
                        Dim intaccess As System.Collections.Generic.IList(Of Independentsoft.Exchange.Autodiscover.OutlookWebAccessUrl) = wp.InternalAccess.OutlookWebAccessUrls
                        For intx As Integer = 0 To intaccess.Count - 1
                            Log.Debug("OWA Url = " & intaccess.Item(intx).Url)
                            For inta As Integer = 0 To intaccess.Item(intx).AuthenticationMethods.Count - 1
                                Log.Debug("OWA Authentication = " & intaccess.Item(intx).AuthenticationMethods.Item(inta).ToString())
                            Next
                        Next
                    End If
                    If wp.ExternalAccess IsNot Nothing Then
                        Dim intaccess As System.Collections.Generic.IList(Of Independentsoft.Exchange.Autodiscover.OutlookWebAccessUrl) = wp.ExternalAccess.OutlookWebAccessUrls
                        For intx As Integer = 0 To intaccess.Count - 1
                            Log.Debug("OWA Url = " & intaccess.Item(intx).Url)
                            For inta As Integer = 0 To intaccess.Item(intx).AuthenticationMethods.Count - 1
                                Log.Debug("OWA Authentication = " & intaccess.Item(intx).AuthenticationMethods.Item(inta).ToString())
                            Next
                        Next
                    End If
                End If

            End If

            ' The OWA entries logged above have no effect on this result, which is only the EWS
            ' URL.
            Log.Debug("---Autodiscover Outlook END --- Return value: " & sAutoDiscoverServer)
            Return sAutoDiscoverServer
        Catch ex As Independentsoft.Exchange.Autodiscover.AutodiscoverException
            Log.Error("GetAutoDiscoverOutlookInfoICred ADE: " & ex.Message)
            Throw New Exception(ex.Message.ToString)
        Catch ex As System.Net.WebException
            Log.Error("GetAutoDiscoverOutlookInfoICred WE: " & ex.Message)
            Throw New Exception(ex.Message.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Resolves searchphrase through the service that InitServiceMailbox prepares and returns pairs
    ''' of {name, e-mail address}. The limit counts only resolutions that carry a mailbox.
    ''' </summary>
    Public Function GetGALUsers(ByVal MaxCountOfResults As Integer, ByVal searchphrase As String) As List(Of String())
        InitServiceMailbox()
        Dim oReturn As List(Of String()) = New List(Of String())
        Dim i As Integer = 0
        Try
            Dim result As Independentsoft.Exchange.ResolveNamesResponse = myServiceService.ResolveNames(searchphrase)
            For ir As Integer = 0 To result.Resolutions.Count - 1
                Dim res As Independentsoft.Exchange.Resolution = result.Resolutions(ir)
                If res IsNot Nothing Then
                    If res.Mailbox IsNot Nothing Then
                        Dim Contact As Independentsoft.Exchange.Mailbox = res.Mailbox
                        Log.Debug("GetGALUSers 1 Name: " & Contact.Name)
                        Log.Debug("GetGALUSers 1 E-Mail: " & Contact.EmailAddress)
                        ' arr(1) declares upper bound 1, so each entry holds exactly two strings:
                        ' index 0 is the name and index 1 is the address.
                        Dim arr(1) As String
                        arr(0) = Contact.Name
                        arr(1) = Contact.EmailAddress

                        oReturn.Add(arr)
                        i += 1
                        ' The check runs after each increment starting from 1, so
                        ' MaxCountOfResults = 3 stops after the third mailbox. A value of 0 or
                        ' less never matches, so all resolutions are returned.
                        If i = MaxCountOfResults Then
                            Exit For
                        End If
                    End If
                    ' Contact data is only logged and is not added to oReturn.
                    If res.Contact IsNot Nothing Then
                        Dim Contact As Independentsoft.Exchange.Contact = res.Contact
                        Log.Debug("GetGALUSers 2 Name: " & Contact.GivenName)
                        Log.Debug("GetGALUSers 2 E-Mail: " & Contact.Email1Address)
                    End If
                End If
            Next
            Return oReturn
        Catch ex As Independentsoft.Exchange.ServiceRequestException
            ' Both handlers rethrow with only the message text. Other exception types propagate
            ' unchanged.
            Throw New Exception(ex.Message.ToString)
        Catch ex As System.Net.WebException
            Throw New Exception(ex.Message.ToString)
        End Try
    End Function
End Class
