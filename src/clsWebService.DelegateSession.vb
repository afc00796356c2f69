' Prepares the shared delegate EWS session, ewsDelegateService plus ewsDelegateMailbox, so that
' later calls act on one target mailbox through impersonation. InitSession2010Delegate picks the
' endpoint (the configured server, an autodiscover result, a cloud host or an OAuth office
' endpoint), then the credentials, an optional proxy and the request version, and finally binds
' impersonation and the mailbox object to the given address. The request version comes either from
' the INI_FixExchangeVersion setting or from the ServerVersionInfo of an Inbox FindFolder probe,
' which HandleExchangeVersion maps to a library version. Session objects, CurrentServer, the
' cached OAuth token and endpoint, and the server time zones live in class and gSettings fields
' shared with other code, so a repeated call for another mailbox reuses what is cached.
Imports System.IO
Imports System.Net
Imports Exchange2007.Autodiscover
Imports NLog
Imports microsoft.ews

Partial Public Class clsWebService

    ''' <summary>
    ''' Returns True on success. Every failure, including an empty address, is logged and rethrown
    ''' wrapped in a new Exception, so the function never returns False and callers must catch.
    ''' </summary>
    Public Function InitSession2010Delegate(ByVal sMailbox As String) As Boolean
        ' These version parts stay 0 when the probe is skipped or returns Nothing, and
        ' HandleExchangeVersion maps major 0 to Exchange2010_SP2.
        Dim ExchangeversionMajor As Integer, ExchangeversionMinor As Integer
        Dim ExchangeVersionMajorBuildNumber As Integer, ExchangeVersionMinorBuildNumber As Integer

        Try

            ' Rejects a null or empty address before any network call; the throw is caught below
            ' and wrapped again.
            If String.IsNullOrEmpty(sMailbox) Then
                Throw New Exception("InitSession2010Delegate Empty E-Mail Adress! Check Active Directory settings.")
            End If

            Dim myExchangeServer As String = gSettings.GlobalSettings.ExchangeServer
            ' A non-empty OtherServer replaces the globally configured Exchange host in both
            ' credential branches.
            If Not String.IsNullOrEmpty(OtherServer) Then
                myExchangeServer = OtherServer
            End If
            ' Windows integrated branch: the process's default credentials are used, and no cloud
            ' detection, OAuth or proxy handling happens here.
            If UseWIAWebService Then
                Dim cred As ICredentials = CredentialCache.DefaultCredentials
                Dim sExchangeURL As String = String.Empty
                sExchangeURL = CStr(IIf(gSettings.GlobalSettings.UseSSL2010, "https", "http")) & "://" & myExchangeServer & "/ews/Exchange.asmx"
                Log.Debug("InitSession2010Delegate DEFCRED URL Exchange: " & sExchangeURL)
                If gSettings.GlobalSettings.MultiServer Then
                    ' In multi-server mode the autodiscover result replaces the built URL as
                    ' returned.
                    sExchangeURL = GetAutoDiscoverOutlookInfoICred(cred, myExchangeServer, sMailbox)
                End If
                ' CurrentServer records the URL actually used so other code can read it.
                CurrentServer = sExchangeURL
                ewsDelegateService = New Independentsoft.Exchange.Service(sExchangeURL, cred)
                Log.Debug("InitSession2010Delegate DEFCRED 1 URL Exchange: " & sExchangeURL)
                ' A value of -1 or lower means no fixed version. A value of 0 or above is cast
                ' directly to the library's RequestServerVersion enum.
                If mySettingsOof.INI_FixExchangeVersion > -1 Then
                    Dim exchangeserverversion As Independentsoft.Exchange.RequestServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2010_SP2

                    exchangeserverversion = CType(mySettingsOof.INI_FixExchangeVersion, Independentsoft.Exchange.RequestServerVersion)
                    Log.Debug(String.Format("InitSession2010Delegate FixExchangeVersion: {0} - {1}", mySettingsOof.INI_FixExchangeVersion, exchangeserverversion))
                    ewsDelegateService.RequestServerVersion = exchangeserverversion
                Else
                    Log.Debug(String.Format("InitSession2010Delegate Get restriction for Server-Version"))
                    Dim filter As New Independentsoft.Exchange.IsEqualTo(Independentsoft.Exchange.FolderPropertyPath.FolderClass, Independentsoft.Exchange.FolderClass.MailFolder)
                    Log.Debug(String.Format("InitSession2010Delegate Get restriction for Server-Version 1"))
                    ' Probes the Inbox with a mail-folder filter only to read ServerVersionInfo
                    ' from the response; the folders found are not used.
                    Dim response As Independentsoft.Exchange.FindFolderResponse = ewsDelegateService.FindFolder(Independentsoft.Exchange.StandardFolder.Inbox, filter)
                    Log.Debug(String.Format("InitSession2010Delegate Get restriction for Server-Version 2"))
                    If response IsNot Nothing Then
                        Log.Debug(String.Format("InitSession2010Delegate Get restriction for Server-Version 3"))
                        ExchangeversionMajor = response.ServerVersionInfo.MajorVersion
                        ExchangeversionMinor = response.ServerVersionInfo.MinorVersion
                        ExchangeVersionMajorBuildNumber = response.ServerVersionInfo.MajorBuildNumber
                        ExchangeVersionMinorBuildNumber = response.ServerVersionInfo.MinorBuildNumber
                        Log.Debug(String.Format("InitSession2010Delegate - Major: {0} Minor: {1} MajorBuild: {2} MinorBuild {3}", ExchangeversionMajor, ExchangeversionMinor, ExchangeVersionMajorBuildNumber, ExchangeVersionMinorBuildNumber))
                    End If
                    Log.Debug(String.Format("InitSession2010Delegate Get restriction for Server-Version 4"))
                End If
                ' bKeepAlive is a class-level setting that is applied to each new service
                ' instance.
                ewsDelegateService.KeepAlive = bKeepAlive
                Log.Debug("InitSession2010Delegate DEFCRED 2")
                ' Only when no delegate mailbox exists yet are the mailbox and InitServiceMailbox
                ' set up and the probed version applied. On later calls the probed version is not
                ' applied here.
                If ewsDelegateMailbox Is Nothing Then
                    ewsDelegateMailbox = New Independentsoft.Exchange.Mailbox(sMailbox)
                    Log.Debug("InitSession2010Delegate DEFCRED 3")
                    InitServiceMailbox()
                    ' A fixed version was already applied above, so HandleExchangeVersion runs
                    ' only when none is configured.
                    If mySettingsOof.INI_FixExchangeVersion <= -1 Then ewsDelegateService.RequestServerVersion = HandleExchangeVersion(ExchangeversionMajor, ExchangeversionMinor, ExchangeVersionMajorBuildNumber, ExchangeVersionMinorBuildNumber)
                End If
            Else
                ' Explicit credentials built from the class's User, Password and Domain; they are
                ' used for autodiscover and for non-cloud servers.
                Dim cred As NetworkCredential = New NetworkCredential(User, Password, Domain)
                Dim sExchangeURL As String = String.Empty
                sExchangeURL = CStr(IIf(gSettings.GlobalSettings.UseSSL2010, "https", "http")) & "://" & myExchangeServer & "/ews/Exchange.asmx"
                Dim isCloudUser As Boolean = False

                ' Hosts containing these strings count as cloud. Autodiscover or INI_NoExchange
                ' below can also set the flag, but nothing sets it back to False.
                If sExchangeURL.ToLower.Contains("outlook.office") Then
                    isCloudUser = True
                End If
                If sExchangeURL.ToLower.Contains("partner.outlook.cn") Then
                    isCloudUser = True
                End If
                sExchangeURL = CStr(IIf(gSettings.GlobalSettings.UseSSL2010, "https", "http")) & "://" & myExchangeServer & "/ews/Exchange.asmx"

                ' Autodiscover decides the URL only in multi-server mode; otherwise the URL built
                ' from the configured host is kept.
                If gSettings.GlobalSettings.MultiServer Then
                    If ADConnected Then
                        Dim sExchangeURI As String = GetAutoDiscoverOutlookInfoNWCred(cred, myExchangeServer, sMailbox)
                        If Not String.IsNullOrEmpty(sExchangeURI) Then
                            If sExchangeURI.ToLower.EndsWith("|iscloud") Then
                                isCloudUser = True
                            End If
                            sExchangeURI = sExchangeURI.Replace("|iscloud", "")
                            sExchangeURL = sExchangeURI
                        Else
                            ' An empty autodiscover result falls back to the main ewsService URL
                            ' when that service exists, and otherwise to the built URL.
                            If ewsService IsNot Nothing Then
                                sExchangeURL = ewsService.Url
                            End If
                        End If
                    Else
                        ' Without a directory connection, autodiscover runs against the configured
                        ' cloud host, and only when the processed cloud user value is not empty.
                        Dim CryptEnc As New CryptEncrypt
                        Dim usercloud As String = CryptEnc.PassWord_EnCrypt(mySettingsOof.INI_CloudServerUser)
                        Dim sExchangeURI As String = String.Empty
                        If Not String.IsNullOrEmpty(usercloud) Then
                            If String.IsNullOrEmpty(mySettingsOof.INI_CloudServerServer) Then
                                ' Writes the default host back into the settings object, so later
                                ' calls and the INI_NoExchange override below see it too.
                                mySettingsOof.INI_CloudServerServer = "outlook.office365.com"
                            End If
                            ' Autodiscover errors here are logged and swallowed, so the code
                            ' continues to the ewsService or built-URL fallback.
                            Try
                                sExchangeURI = GetAutoDiscoverOutlookInfoNWCred(cred, mySettingsOof.INI_CloudServerServer, sMailbox)
                            Catch ex As Exception
                                Log.Error("InitSession2010Delegate: " & sMailbox & " - " & ex.ToString)
                            End Try
                        End If
                        If Not String.IsNullOrEmpty(sExchangeURI) Then
                            If sExchangeURI.ToLower.EndsWith("|iscloud") Then
                                isCloudUser = True
                            End If
                            sExchangeURI = sExchangeURI.Replace("|iscloud", "")
                            sExchangeURL = sExchangeURI
                        Else
                            If ewsService IsNot Nothing Then
                                sExchangeURL = ewsService.Url
                            End If
                        End If
                    End If
                End If

                ' in case if the cloud server is hard set via INI file we need to use the cloudserver and not the ADSI to recieve a value! => fix for live 23.08.2017
                If mySettingsOof.INI_NoExchange AndAlso isCloudUser = False Then
                    ' Hard Override of CloudServer Service
                    isCloudUser = True
                    ' Builds the forced cloud URL from INI_CloudServerServer, using the same
                    ' scheme rule as the non-cloud URL.
                    sExchangeURL = CStr(IIf(gSettings.GlobalSettings.UseSSL2010, "https", "http")) & "://" & mySettingsOof.INI_CloudServerServer & "/ews/Exchange.asmx"
                End If

                ' The cloud decision is stored on the selected user for other code. When no user
                ' is selected it is only logged, and the session still proceeds.
                If gSettings.mySelected_user IsNot Nothing Then
                    gSettings.mySelected_user.IsCloudUser = isCloudUser
                Else
                    Log.Error("InitSession2010Delegate - mySelectedUser is NOTHING. Can't set IsCloudUser")
                End If

                CurrentServer = sExchangeURL
                Log.Debug("InitSession2010Delegate NWCRED 1 URL Exchange: " & sExchangeURL)

                ' Cloud mailboxes use either OAuth or the stored cloud account; non-cloud
                ' mailboxes use the credential built at the start of this branch.
                If isCloudUser = True Then
                    ' cloud service

                    If gSettings.GlobalSettings.IsCIPVerified AndAlso gSettings.GlobalSettings.UseOauth Then
                        'oauth 

                        Dim useOauth As Boolean = False
                        Dim refreshOauth As Boolean = False
                        If gSettings.GlobalSettings.IsCIPVerified AndAlso gSettings.GlobalSettings.UseOauth Then
                            useOauth = True
                        End If
                        If useOauth Then

                            ' A new token is requested when none is held or it is no longer
                            ' valid.
                            If gSettings.token4Oauth Is Nothing OrElse gSettings.TokenIsStillValid() = False Then
                                refreshOauth = True
                            End If

                        End If

                        ' The office endpoint is fetched through the customer web request once and
                        ' cached in gSettings.officeEndPoint, so later sessions reuse it without a
                        ' request.
                        If String.IsNullOrEmpty(gSettings.officeEndPoint) Then
                            Try
                                Dim reqCustomer As New WebRequestPage(gSettings.GlobalSettings.WebCode, gSettings.GlobalSettings.CustomerID)
                                Dim cusret As RequestTypes.returnCustomer = reqCustomer.GetCustomerId
                                ' Any responseState other than ok aborts with the response value
                                ' as the message, and the catch below wraps it again as an OAUTH
                                ' preparation error.
                                If cusret.responseState <> "ok" Then
                                    Throw New Exception(cusret.responseValue)
                                End If
                                Log.Debug("Office Endpoint from Request: {0}", cusret.customer_OfficeEndPoint)
                                ' An empty endpoint from the request falls back to the public
                                ' Office 365 host before it is cached.
                                If String.IsNullOrEmpty(cusret.customer_OfficeEndPoint) Then
                                    cusret.customer_OfficeEndPoint = "outlook.office365.com"
                                End If
                                gSettings.officeEndPoint = cusret.customer_OfficeEndPoint
                            Catch ex As Exception
                                Throw New Exception("Error in prepare OAUTH: " & ex.ToString)
                            End Try
                        End If
                        If refreshOauth Then
                            Try
                                Dim reqToken As New WebRequestToken(gSettings.GlobalSettings.WebCode, gSettings.GlobalSettings.CustomerID)
                                ' The token is kept as the raw returned string in
                                ' gSettings.token4Oauth. It is later parsed as JSON, so it must
                                ' contain an access_token field.
                                Dim tokenret As RequestTypes.returnString = reqToken.GetToken(False)

                                If tokenret.responseState <> "ok" Then
                                    Throw New Exception(tokenret.responseValue)
                                End If
                                Dim ret As String = tokenret.returnValue
                                ' An empty token is also added to gSettings.ErrorMessages so the
                                ' text is available elsewhere, and then the session fails.
                                If String.IsNullOrEmpty(ret) Then
                                    Dim txt As String = "TOKEN is nothing! Login at CI-Cloud-Portal and make sure Token exist for Impersonation."
                                    gSettings.ErrorMessages.Add(txt)
                                    Throw New Exception(txt)
                                End If

                                gSettings.token4Oauth = ret
                            Catch ex As Exception
                                Throw New Exception("Error in prepare OAUTH: " & ex.ToString)
                            End Try
                        End If

                        ' The OAuth service ignores sExchangeURL and always uses https with the
                        ' cached office endpoint; only the OAuth token authenticates it, and no
                        ' NetworkCredential is attached.
                        ewsDelegateService = New Independentsoft.Exchange.Service(String.Format("https://{0}/EWS/Exchange.asmx", gSettings.officeEndPoint))
                        ' The stored token JSON is parsed on every call, including when a cached
                        ' token is reused, and only its access_token field is read.
                        Dim json = Newtonsoft.Json.JsonConvert.DeserializeObject(gSettings.token4Oauth)
                        Dim accessToken = json("access_token").ToString()
                        ewsDelegateService.OAuthToken = New Independentsoft.Exchange.OAuthToken(accessToken)
                        ' This version is overwritten again below before any request is made.
                        ewsDelegateService.RequestServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2010_SP2

                    Else

                        'not oauth
                        Dim CryptEnc As New CryptEncrypt
                        ' The cloud user and password both go through
                        ' CryptEncrypt.PassWord_EnCrypt before the credential is built, and the
                        ' credential has no domain.
                        Dim usercloud As String = CryptEnc.PassWord_EnCrypt(mySettingsOof.INI_CloudServerUser)
                        Dim passcloud As String = CryptEnc.PassWord_EnCrypt(mySettingsOof.INI_CloudServerPass)
                        Dim cloudcred As NetworkCredential = New NetworkCredential(usercloud, passcloud)
                        ewsDelegateService = New Independentsoft.Exchange.Service(sExchangeURL, cloudcred)

                    End If


                Else
                    ewsDelegateService = New Independentsoft.Exchange.Service(sExchangeURL, cred)
                End If


                ' A proxy is set up when either a server or a protocol is configured. With a port,
                ' the protocol and server strings are concatenated into the host argument.
                If Not (String.IsNullOrEmpty(mySettingsOof.INI_ProxyServer)) Or Not (String.IsNullOrEmpty(mySettingsOof.INI_ProxyProtocol)) Then

                    Dim myWebProxy As System.Net.WebProxy = Nothing
                    ' INI_ProxyPort is tested through ToString, so the port constructor is used
                    ' whenever that string is not empty. The other constructor uses the protocol
                    ' value alone as the address and bypasses local addresses.
                    If Not String.IsNullOrEmpty(mySettingsOof.INI_ProxyPort.ToString) Then
                        myWebProxy = New System.Net.WebProxy((mySettingsOof.INI_ProxyProtocol & mySettingsOof.INI_ProxyServer), Convert.ToInt32(mySettingsOof.INI_ProxyPort))
                    Else
                        myWebProxy = New System.Net.WebProxy(mySettingsOof.INI_ProxyProtocol, True)
                    End If

                    ' Proxy user and password go through the same CryptEncrypt call as the cloud
                    ' account. Without a proxy user, the process's default credentials are sent to
                    ' the proxy.
                    If Not (String.IsNullOrEmpty(mySettingsOof.INI_ProxyServerUser)) Then
                        Dim myProxyCrypt As New CryptEncrypt
                        Dim proxyuser As String = myProxyCrypt.PassWord_EnCrypt(mySettingsOof.INI_ProxyServerUser)
                        Dim proxypass As String = myProxyCrypt.PassWord_EnCrypt(mySettingsOof.INI_ProxyServerPass)
                        Dim proxycred As NetworkCredential = New NetworkCredential(proxyuser, proxypass)
                        myWebProxy.Credentials = proxycred
                    Else
                        myWebProxy.Credentials = CredentialCache.DefaultCredentials
                    End If
                    ' Local addresses skip the proxy whichever constructor built it.
                    myWebProxy.BypassProxyOnLocal = True
                    If Not myWebProxy Is Nothing Then
                        ewsDelegateService.Proxy = myWebProxy
                    End If

                    Log.Debug(String.Format("InitSession2010Delegate Setting Protocoll: {0} Server: {1}", mySettingsOof.INI_ProxyProtocol, mySettingsOof.INI_ProxyServer))
                End If

                Log.Debug(String.Format("InitSession2010Delegate Init ewsrequestversion to Exchange2010SP2 {0}", Independentsoft.Exchange.RequestServerVersion.Exchange2010_SP2))
                ' Gives the impersonated probe below a defined request version; the fixed or
                ' detected version may replace it afterwards.
                ewsDelegateService.RequestServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2010_SP2

                Log.Debug(String.Format("InitSession2010Delegate Setting impersonation to {0}", sMailbox))
                ' X-AnchorMailbox routes requests to the target mailbox and ExchangeImpersonation
                ' makes them act as it. Both are set before the probe, so the probe already runs
                ' as the target user.
                ewsDelegateService.Headers.Item("X-AnchorMailbox") = sMailbox
                ewsDelegateService.ExchangeImpersonation = New Independentsoft.Exchange.Identity(sMailbox)

                'Getting ServerVersion infos dir inside the account to read correct Exchange-Version
                If mySettingsOof.INI_FixExchangeVersion > -1 Then
                    Dim exchangeserverversion As Independentsoft.Exchange.RequestServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2010_SP2

                    exchangeserverversion = CType(mySettingsOof.INI_FixExchangeVersion, Independentsoft.Exchange.RequestServerVersion)
                    Log.Debug(String.Format("InitSession2010Delegate FixExchangeVersion: {0} - {1}", mySettingsOof.INI_FixExchangeVersion, exchangeserverversion))
                    ewsDelegateService.RequestServerVersion = exchangeserverversion
                Else
                    Log.Debug(String.Format("InitSession2010Delegate Get restriction for Server-Version"))
                    Dim filter As New Independentsoft.Exchange.IsEqualTo(Independentsoft.Exchange.FolderPropertyPath.FolderClass, Independentsoft.Exchange.FolderClass.MailFolder)
                    Log.Debug(String.Format("InitSession2010Delegate Get restriction for Server-Version 1"))
                    ' Same probe and logging as in the Windows-credential branch; this request
                    ' uses the Exchange2010_SP2 version set above unless a fixed one replaced it.
                    Dim response As Independentsoft.Exchange.FindFolderResponse = ewsDelegateService.FindFolder(Independentsoft.Exchange.StandardFolder.Inbox, filter)
                    Log.Debug(String.Format("InitSession2010Delegate Get restriction for Server-Version 2"))
                    If response IsNot Nothing Then
                        Log.Debug(String.Format("InitSession2010Delegate Get restriction for Server-Version 3"))
                        ExchangeversionMajor = response.ServerVersionInfo.MajorVersion
                        ExchangeversionMinor = response.ServerVersionInfo.MinorVersion
                        ExchangeVersionMajorBuildNumber = response.ServerVersionInfo.MajorBuildNumber
                        ExchangeVersionMinorBuildNumber = response.ServerVersionInfo.MinorBuildNumber
                        Log.Debug(String.Format("InitSession2010Delegate InitSession2010 - Major: {0} Minor: {1} MajorBuild: {2} MinorBuild {3}", ExchangeversionMajor, ExchangeversionMinor, ExchangeVersionMajorBuildNumber, ExchangeVersionMinorBuildNumber))
                    End If
                    Log.Debug(String.Format("InitSession2010Delegate Get restriction for Server-Version 4"))
                End If
                ewsDelegateService.KeepAlive = bKeepAlive
                Log.Debug("InitSession2010Delegate NWCRED 2")
                ' As in the other branch, only a first call creates the mailbox, calls
                ' InitServiceMailbox and applies the detected version.
                If ewsDelegateMailbox Is Nothing Then
                    ewsDelegateMailbox = New Independentsoft.Exchange.Mailbox(sMailbox)
                    Log.Debug("InitSession2010Delegate NWCRED 3")
                    InitServiceMailbox()
                    If mySettingsOof.INI_FixExchangeVersion <= -1 Then ewsDelegateService.RequestServerVersion = HandleExchangeVersion(ExchangeversionMajor, ExchangeversionMinor, ExchangeVersionMajorBuildNumber, ExchangeVersionMinorBuildNumber)
                End If

            End If

            ' Runs for both branches. The Windows-credential branch sets no impersonation earlier,
            ' so this is where it is first attached there. The comparison is case-sensitive, so a
            ' case difference also resets it.
            If ewsDelegateService.ExchangeImpersonation Is Nothing OrElse ewsDelegateService.ExchangeImpersonation.PrimarySmtpAddress <> sMailbox Then
                Log.Debug(String.Format("InitSession2010Delegate CHECKMAILBOX Setting impersonation to {0}", sMailbox))
                ewsDelegateService.Headers.Item("X-AnchorMailbox") = sMailbox
                ewsDelegateService.ExchangeImpersonation = New Independentsoft.Exchange.Identity(sMailbox)
                Log.Debug(String.Format("InitSession2010Delegate CHECKMAILBOX Setting impersonation DONE to {0}", sMailbox))
            End If
            ' The mailbox object is compared case-insensitively and replaced when a different
            ' address is requested, which also resets the anchor header and impersonation.
            ' InitServiceMailbox is not called again on this path.
            If ewsDelegateMailbox.EmailAddress.ToLower <> sMailbox.ToLower Then
                Log.Debug(String.Format("InitSession2010Delegate SET new ewsDelegateMailbox"))
                ewsDelegateMailbox = New Independentsoft.Exchange.Mailbox(sMailbox)
                Log.Debug(String.Format("InitSession2010Delegate SET new ewsDelegateMailbox-Impersonation"))
                ewsDelegateService.Headers.Item("X-AnchorMailbox") = sMailbox
                ewsDelegateService.ExchangeImpersonation = New Independentsoft.Exchange.Identity(sMailbox)
            End If


            'get servertimezone
            If gSettings.ewsServiceServerTimezones Is Nothing Then
                ' Server time zones are fetched only while the shared gSettings cache is empty, so
                ' the first successful session fills it for all later ones.
                Log.Debug(String.Format("InitSession2010Delegate GetServerTimeZones {0}", Now()))
                Dim ewstimeZoneDef As Independentsoft.Exchange.GetServerTimeZonesResponse = ewsDelegateService.GetServerTimeZones()
                gSettings.ewsServiceServerTimezones = ewstimeZoneDef.TimeZoneDefinitions
            End If
            Log.Debug(String.Format("InitSession2010Delegate EXIT InitSession 2010 {0}", Now()))
        Catch ex As Exception
            Log.Error("InitSession2010Delegate : " & ex.ToString)
            ' The original exception text, stack trace included, is embedded in the new message
            ' only as text, and the thrown type is always plain Exception.
            Throw New Exception(String.Format("ERROR InitSession2010Delegate : {0}", ex.ToString))
        End Try

        Log.Debug("Leave InitSession2010Delegate  - Return True")
        ' Reached only when no exception escaped, so True is the only value ever returned.
        Return True
    End Function
    ''' <summary>
    ''' Maps the ServerVersionInfo numbers from the Inbox probe to a library RequestServerVersion,
    ''' starting from Exchange2007_SP1 when no case assigns another value. Traced examples: 14.1
    ''' gives Exchange2010_SP1, 15.0 with major build 847 or more gives Exchange2013_SP1, 15.0.775
    ''' gives Exchange2013, 15.1 or 15.2 gives Exchange2016, and 16 falls to Exchange2013.
    ''' </summary>
    Private Function HandleExchangeVersion(ExchangeversionMajor As Integer, ExchangeversionMinor As Integer, ExchangeVersionMajorBuildNumber As Integer, ExchangeVersionMinorBuildNumber As Integer) As Independentsoft.Exchange.RequestServerVersion
        Dim ExchangeServerVersion As Independentsoft.Exchange.RequestServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2007_SP1
        Try

            Select Case ExchangeversionMajor
                ' Major 0 is what the caller passes when the probe returned Nothing, because its
                ' locals stay 0; that case gets Exchange2010_SP2.
                Case 0
                    Log.Debug("HandleExchangeVersion 0")
                    ExchangeServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2010_SP2
                ' Majors 1 to 13 also switch on two global settings, ForwardOverADOnly and
                ' DeleteADForwardingToo, so this call changes behaviour elsewhere and not only the
                ' returned version.
                Case 1 To 13
                    Log.Debug("HandleExchangeVersion 1 to 13")
                    ExchangeServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2007_SP1
                    gSettings.GlobalSettings.ForwardOverADOnly = True
                    gSettings.GlobalSettings.DeleteADForwardingToo = True
                Case 14
                    Log.Debug("HandleExchangeVersion 14")
                    Try
                        Select Case ExchangeversionMinor
                            Case 0
                                Log.Debug("HandleExchangeVersion 14-0")
                                ExchangeServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2010
                            Case 1
                                Log.Debug("HandleExchangeVersion 14-1")
                                ExchangeServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2010_SP1
                            Case 2
                                Log.Debug("HandleExchangeVersion 14-2")
                                ExchangeServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2010_SP2
                            ' Any other 14.x minor, such as 14.3, is treated as Exchange2010_SP2.
                            Case Else

                                Log.Debug("HandleExchangeVersion 14-ELSE")
                                ExchangeServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2010_SP2
                        End Select
                    Catch ex As Exception
                        Log.Error("HandleExchangeVersion 14 ex:" & ex.Message)
                        ExchangeServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2010_SP2
                    End Try

                Case 15
                    ' A negative minor matches neither case and keeps the Exchange2007_SP1
                    ' default.
                    Select Case ExchangeversionMinor
                        Case 0
                            ' Build 847 is the threshold between the two 2013 values: 15.0.847 and
                            ' above give Exchange2013_SP1, while 15.0.846 gives Exchange2013.
                            If ExchangeVersionMajorBuildNumber >= 847 Then
                                Log.Debug("HandleExchangeVersion 15.0 >= 847: " & ExchangeVersionMajorBuildNumber)
                                ExchangeServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2013_SP1
                            Else
                                Log.Debug("HandleExchangeVersion 15.0 else: " & ExchangeVersionMajorBuildNumber)
                                ExchangeServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2013
                            End If
                        Case Is > 0
                            Log.Debug("HandleExchangeVersion 15.1")
                            ExchangeServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2016
                    End Select
                ' Any major above 15 or below 0 lands here and is requested as Exchange2013.
                Case Else

                    Log.Debug("HandleExchangeVersion ELSE")
                    ExchangeServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2013
            End Select
        Catch ex As Exception
            ' Any failure during the mapping falls back to Exchange2010_SP2.
            Log.Error("HandleExchangeVersion ex:" & ex.Message)
            ExchangeServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2010_SP2
        End Try

        Try
            ' A fixed version setting of 0 or more overrides the mapped result. Both call sites in
            ' InitSession2010Delegate call this only when the setting is -1 or lower, so there the
            ' mapped value is returned.
            If mySettingsOof.INI_FixExchangeVersion > -1 Then
                Log.Debug(String.Format("ServerVersion: {0}", ExchangeServerVersion))
                ExchangeServerVersion = CType(mySettingsOof.INI_FixExchangeVersion, Independentsoft.Exchange.RequestServerVersion)
                Log.Debug(String.Format("Fixed to: {0}", ExchangeServerVersion))
            End If
        Catch ex As Exception
            ' If reading or casting the setting fails, the result becomes Exchange2010_SP2, even
            ' when the mapping had chosen another value.
            ExchangeServerVersion = Independentsoft.Exchange.RequestServerVersion.Exchange2010_SP2
            Log.Debug(String.Format("ERROR in RequestServerVersion - Fixed to: {0}", ExchangeServerVersion))
        End Try
        Return ExchangeServerVersion
    End Function


End Class
