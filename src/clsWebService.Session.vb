' Builds or reuses the shared Exchange Web Services session (ewsService and ewsMailbox) for one
' mailbox, ahead of other requests made through this class. InitSession2010 picks an endpoint URL
' from settings, an override server or autodiscovery. It then picks credentials: the process's
' default credentials, explicit domain credentials, stored cloud credentials, or an OAuth token
' fetched from a web service. Proxy, request server version and impersonation are set after that.
' State is shared through class fields (LastMailBox, CurrentServer, ewsService, ewsMailbox) and
' through gSettings, which caches the request server version, the OAuth token, the office endpoint
' and the server time zones across calls. On any failure the service is dropped and a wrapped
' exception is rethrown, so a later call for the same mailbox rebuilds instead of taking the early
' exit.
Imports galnetix.RequestTypes.GET.OOFrequest
Imports galnetix.RequestTypes
Imports Independentsoft
Imports Independentsoft.Exchange

Partial Public Class clsWebService

    ''' <summary>
    ''' Returns True once the session is ready for sMailbox. It never returns False, because every
    ''' failure inside the Try is logged and rethrown as a new exception.
    ''' </summary>
    Public Function InitSession2010(ByVal sMailbox As String) As Boolean
        Try


            ' These are filled only when a FindFolder version probe succeeds. In the
            ' non-default-credential path with a fixed version configured, they are still 0 when
            ' passed to HandleExchangeVersion.
            Dim majorVersion As Integer
            Dim minorVersion As Integer
            Dim majorBuildNumber As Integer
            Dim minorBuildNumber As Integer

            ' One specific mailbox address is redirected to another before any other check, so the
            ' session, LastMailBox and impersonation all use the replacement address.
            If sMailbox IsNot Nothing AndAlso sMailbox.ToLower() = "admin@customer.example" Then sMailbox = "support@vendor.example"

            ' A null mailbox passes the redirect check above and is rejected here along with an
            ' empty one.
            If String.IsNullOrEmpty(sMailbox) Then Throw New Exception("Empty E-Mail Adress! Check Active Directory settings.")

            ' A repeat call for the same mailbox, while a service exists, returns True at once,
            ' without rebuilding anything. LastMailBox is recorded before any connection step
            ' runs, so it stays set even when a later step throws.
            If LastMailBox = sMailbox AndAlso ewsService IsNot Nothing Then
                Log.Debug("InitSession2010 lastmailbox = " & sMailbox & " - EXIT")
                Return True
            End If

            LastMailBox = sMailbox

            ' When OtherServer is set, it overrides the configured Exchange server for both
            ' credential paths.
            Dim sServer As String = gSettings.GlobalSettings.ExchangeServer
            If Not String.IsNullOrEmpty(OtherServer) Then sServer = OtherServer

            ' With UseWIAWebService set, the service authenticates as the running process through
            ' default credentials. The Else path builds explicit user, password and domain
            ' credentials and can switch to cloud credentials or OAuth.
            If UseWIAWebService Then
                Dim ctCredentials As System.Net.ICredentials = System.Net.CredentialCache.DefaultCredentials

                Dim sUrl As String = String.Empty

                sUrl = $"{IIf(gSettings.GlobalSettings.UseSSL2010, "https", "http")}://{sServer}/ews/Exchange.asmx"
                Log.Debug("InitSession2010 - DEFCRED URL Exchange: " & sUrl)

                ' In a multi-server setup the URL built above is replaced entirely by the
                ' autodiscover result for this mailbox, so the server string only seeds the
                ' lookup.
                If gSettings.GlobalSettings.MultiServer Then sUrl = GetAutoDiscoverOutlookInfoICred(ctCredentials, sServer, sMailbox)

                CurrentServer = sUrl
                ewsService = New Service(sUrl,
                                         ctCredentials)
                Log.Debug("DEFCRED 1 URL Exchange: " & sUrl)

                ' Any value above -1 is a fixed version and is cast straight to the enum, skipping
                ' the probe. In the Else case the probed version numbers are only logged here, not
                ' applied to the service.
                If mySettingsOof.INI_FixExchangeVersion > -1 Then
                    Dim rqV As RequestServerVersion = RequestServerVersion.Exchange2016

                    rqV = CType(mySettingsOof.INI_FixExchangeVersion, RequestServerVersion)


                    Log.Debug($"FixExchangeVersion: {mySettingsOof.INI_FixExchangeVersion} - {rqV}")

                    ewsService.RequestServerVersion = rqV
                Else
                    Log.Trace($"Get restriction for Server-Version")

                    Dim filterEquals As New IsEqualTo(FolderPropertyPath.FolderClass, FolderClass.MailFolder)

                    Log.Debug($"Get restriction for Server-Version 1")
                    ' The probe is a real FindFolder request against public folders. Only the
                    ' ServerVersionInfo carried by its response is read.
                    Dim folders As FindFolderResponse = ewsService.FindFolder(StandardFolder.PublicFolders, filterEquals)
                    Log.Trace($"Get restriction for Server-Version 2")

                    If folders IsNot Nothing Then
                        Log.Trace($"Get restriction for Server-Version 3")

                        majorVersion = folders.ServerVersionInfo.MajorVersion
                        minorVersion = folders.ServerVersionInfo.MinorVersion
                        majorBuildNumber = folders.ServerVersionInfo.MajorBuildNumber
                        minorBuildNumber = folders.ServerVersionInfo.MinorBuildNumber

                        Log.Debug($"InitSession2010 - Major: {majorVersion} Minor: {minorVersion} MajorBuild: {majorBuildNumber} MinorBuild {minorBuildNumber}")
                    End If

                    Log.Debug($"Get restriction for Server-Version 4")
                End If

                ' KeepAlive is applied after construction, so it holds whichever constructor ran.
                ewsService.KeepAlive = bKeepAlive
                Log.Debug("DEFCRED 2")

                ' The mailbox and the saved request version are set only on the first build. Later
                ' calls depend on the address check near the end to replace ewsMailbox when the
                ' mailbox changes.
                If ewsMailbox Is Nothing Then
                    ewsMailbox = New Mailbox(sMailbox)
                    Log.Debug("DEFCRED 3")
                    gSettings.rRequestServerVersion = CInt(ewsService.RequestServerVersion)
                End If
            Else
                ' These explicit credentials are used for autodiscovery and, for non-cloud users,
                ' for the service itself when it is first created.
                Dim ctCredentials As System.Net.NetworkCredential = New System.Net.NetworkCredential(User, Password, Domain)

                Dim sUrl As String = String.Empty

                Dim bUseNWcred As Boolean = False

                If bUseNWcred Then
                    If Not String.IsNullOrEmpty(mySettingsOof.INI_CloudServerServer) AndAlso mySettingsOof.INI_AutoDiscover = False Then sServer = mySettingsOof.INI_CloudServerServer
                End If

                sUrl = $"{IIf(gSettings.GlobalSettings.UseSSL2010, "https", "http")}://{sServer}/ews/Exchange.asmx"

                ' A URL containing either cloud host fragment marks the user as cloud. This also
                ' turns off the multi-server autodiscover branch below.
                Dim bIsCloudUser As Boolean = False
                If (sUrl.ToLower.Contains("outlook.office")) Then
                    bIsCloudUser = True
                End If

                If (sUrl.ToLower().Contains("partner.outlook.cn")) Then
                    bIsCloudUser = True
                End If

                Dim bMuliServer As Boolean = gSettings.GlobalSettings.MultiServer

                If bIsCloudUser Then bMuliServer = False

                ' There are three autodiscover variants: with a directory connection, without one
                ' while Exchange is in use, or cloud-only through the stored cloud server. Each
                ' falls back to the current service's URL when discovery yields nothing. If no
                ' service exists yet, sUrl keeps the URL built above.
                If bMuliServer Then
                    If ADConnected Then
                        ' When the primary server yields no result, discovery is retried once
                        ' against the configured cloud server, if one is set.
                        Dim tmpServer = GetAutoDiscoverOutlookInfoNWCred(ctCredentials, sServer, sMailbox)
                        If String.IsNullOrEmpty(tmpServer) Then
                            If Not String.IsNullOrEmpty(mySettingsOof.INI_CloudServerServer) Then
                                tmpServer = GetAutoDiscoverOutlookInfoNWCred(ctCredentials, mySettingsOof.INI_CloudServerServer, sMailbox)
                            End If
                        End If

                        If Not String.IsNullOrEmpty(tmpServer) Then
                            ' Autodiscover results may end in a "|iscloud" marker. The marker
                            ' flags a cloud mailbox and is removed before the rest is used as the
                            ' URL.
                            If tmpServer.ToLower.EndsWith("|iscloud") Then
                                bIsCloudUser = True
                            End If
                            tmpServer = tmpServer.Replace("|iscloud", "")

                            sUrl = tmpServer
                        Else
                            If ewsService IsNot Nothing Then sUrl = ewsService.Url
                        End If
                    ElseIf Not mySettingsOof.INI_NoExchange Then
                        Dim tmpServer = GetAutoDiscoverOutlookInfoNWCred(ctCredentials, sServer, sMailbox)
                        If String.IsNullOrEmpty(tmpServer) Then
                            If Not String.IsNullOrEmpty(mySettingsOof.INI_CloudServerServer) Then
                                tmpServer = GetAutoDiscoverOutlookInfoNWCred(ctCredentials, mySettingsOof.INI_CloudServerServer, sMailbox)
                            End If
                        End If

                        If Not String.IsNullOrEmpty(tmpServer) Then
                            If tmpServer.ToLower.EndsWith("|iscloud") Then
                                bIsCloudUser = True
                            End If
                            tmpServer = tmpServer.Replace("|iscloud", "")

                            sUrl = tmpServer

                            If Not sUrl.ToLower.StartsWith("http") Then
                                sUrl = $"{IIf(gSettings.GlobalSettings.UseSSL2010, "https", "http")}://{tmpServer}/ews/Exchange.asmx"
                            End If

                        Else
                            If ewsService IsNot Nothing Then sUrl = ewsService.Url
                        End If
                    Else
                        Dim tmpCrypt As New CryptEncrypt
                        ' The stored cloud user passes through PassWord_EnCrypt before use. An
                        ' empty result skips discovery, which leads straight to the fallback
                        ' below.
                        Dim myCloudUser As String = tmpCrypt.PassWord_EnCrypt(mySettingsOof.INI_CloudServerUser)

                        Dim tmpServer As String = String.Empty
                        If Not String.IsNullOrEmpty(myCloudUser) Then
                            If String.IsNullOrEmpty(mySettingsOof.INI_CloudServerServer) Then
                                ' An empty cloud server setting is filled with the Office 365 host
                                ' and written back to the settings object, so later calls and the
                                ' NoExchange block below see it.
                                mySettingsOof.INI_CloudServerServer = "outlook.office365.com"
                            End If

                            ' Discovery failures here are logged and swallowed. tmpServer stays
                            ' empty, so the fallback to the existing service URL applies.
                            Try
                                tmpServer = GetAutoDiscoverOutlookInfoNWCred(ctCredentials, mySettingsOof.INI_CloudServerServer, sMailbox)
                            Catch ex As Exception
                                Log.Error("InitSession2010 AutodiscoverServer: " & sMailbox & " - " & ex.Message)
                            End Try

                        End If

                        If Not String.IsNullOrEmpty(tmpServer) Then
                            If tmpServer.ToLower.EndsWith("|iscloud") Then
                                bIsCloudUser = True
                            End If
                            tmpServer = tmpServer.Replace("|iscloud", "")

                            sUrl = tmpServer
                        Else
                            If ewsService IsNot Nothing Then sUrl = ewsService.Url
                        End If

                    End If

                End If


                ' With INI_NoExchange set, a user not yet flagged as cloud is forced to cloud and
                ' pointed at the configured cloud server, or at the Office 365 host when none is
                ' set. A user already flagged as cloud keeps the discovered URL.
                If mySettingsOof.INI_NoExchange Then
                    If bIsCloudUser = False Then
                        bIsCloudUser = True

                        If String.IsNullOrEmpty(mySettingsOof.INI_CloudServerServer) Then
                            sUrl = $"{IIf(gSettings.GlobalSettings.UseSSL2010, "https", "http")}://outlook.office365.com/ews/Exchange.asmx"
                        Else
                            sUrl = $"{IIf(gSettings.GlobalSettings.UseSSL2010, "https", "http")}://{mySettingsOof.INI_CloudServerServer}/ews/Exchange.asmx"
                        End If
                    End If
                End If

                ' The cloud flag is copied onto the selected user. With no selected user it is
                ' only logged, and the session is still built.
                If gSettings.mySelected_user IsNot Nothing Then
                    gSettings.mySelected_user.IsCloudUser = bIsCloudUser
                Else
                    Log.Debug("InitSession2010 - mySelectedUser is NOTHING. Can't set IsCloudUser")
                End If


                Dim bDoReset As Boolean = False
                ' If the resolved URL equals the current service's URL, the saved server version
                ' is cleared to -1. That sends the version block below into the Exchange2016 and
                ' probe branch instead of reusing the saved value.
                If ewsService IsNot Nothing AndAlso ewsService.Url = sUrl Then bDoReset = True

                If bDoReset Then
                    gSettings.rRequestServerVersion = -1
                End If

                ' CurrentServer records sUrl even when the OAuth path below connects to the office
                ' endpoint instead.
                CurrentServer = sUrl

                Log.Debug("InitSession2010 - NWCRED 1 URL Exchange: " & sUrl & " --- IscloudUser: " & bIsCloudUser)


                If bIsCloudUser Then

                    ' Cloud users get OAuth only when both IsCIPVerified and UseOauth are set.
                    ' Otherwise a new service is built from the stored cloud credentials.
                    If gSettings.GlobalSettings.IsCIPVerified AndAlso gSettings.GlobalSettings.UseOauth Then
                        Dim bUseToken As Boolean = False
                        Dim bGetToken As Boolean = False

                        If gSettings.GlobalSettings.IsCIPVerified AndAlso gSettings.GlobalSettings.UseOauth Then
                            bUseToken = True
                        End If

                        ' A token is requested when none is cached or TokenIsStillValid
                        ' reports False. Otherwise the cached token4Oauth is reused.
                        If bUseToken AndAlso (gSettings.token4Oauth Is Nothing OrElse Not gSettings.TokenIsStillValid()) Then
                            bGetToken = True
                        End If

                        ' The office endpoint is requested only while gSettings.officeEndPoint is
                        ' empty, and the result is cached there. An empty endpoint in the response
                        ' becomes outlook.office365.com.
                        If String.IsNullOrEmpty(gSettings.officeEndPoint) Then
                            Try
                                Dim wrq = New WebRequestPage(gSettings.GlobalSettings.WebCode,
                                                                             gSettings.GlobalSettings.CustomerID)
                                Dim reqValue = wrq.GetCustomerId

                                ' A response state other than "ok" throws with the returned text.
                                ' The local Catch prefixes it with "Error in prepare OAUTH" and
                                ' the outer Catch wraps it again.
                                If reqValue.responseState <> "ok" Then
                                    Throw New Exception(reqValue.responseValue)
                                End If

                                Log.Debug("Office Endpoint from Request: {0}", reqValue.customer_OfficeEndPoint)

                                If String.IsNullOrEmpty(reqValue.customer_OfficeEndPoint) Then
                                    reqValue.customer_OfficeEndPoint = "outlook.office365.com"
                                End If

                                gSettings.officeEndPoint = reqValue.customer_OfficeEndPoint

                            Catch ex As Exception
                                Throw New Exception("Error in prepare OAUTH: " & ex.ToString())
                            End Try
                        End If


                        If bGetToken Then

                            Try
                                Dim wrq = New WebRequestToken(gSettings.GlobalSettings.WebCode,
                                                                             gSettings.GlobalSettings.CustomerID)
                                Dim reqValue = wrq.GetToken(False)

                                If reqValue.responseState <> "ok" Then
                                    Throw New Exception(reqValue.responseValue)
                                End If

                                Dim tmpToken As String = reqValue.returnValue

                                ' An empty token is also added to gSettings.ErrorMessages, so the
                                ' message remains available after this exception unwinds.
                                If String.IsNullOrEmpty(tmpToken) Then
                                    Dim msg As String = "TOKEN is nothing! Login at CI-Cloud-Portal and make sure Token exist for Impersonation."
                                    gSettings.ErrorMessages.Add(msg)
                                    Throw New Exception(msg)
                                End If

                                ' The raw response text is cached as the token and is parsed as
                                ' JSON further down.
                                gSettings.token4Oauth = tmpToken

                            Catch ex As Exception
                                Throw New Exception("Error in prepare OAUTH: " & ex.ToString())
                            End Try

                        End If

                        ' Each OAuth call creates a new service without network credentials. It
                        ' uses the cached office endpoint, over https regardless of UseSSL2010,
                        ' rather than sUrl.
                        ewsService = New Service($"https://{gSettings.officeEndPoint}/EWS/Exchange.asmx")
                        ' token4Oauth holds a JSON document, and only its access_token field is
                        ' passed on as the OAuth token. A parse failure or a missing field throws
                        ' inside the outer Try.
                        Dim objJSON = Newtonsoft.Json.JsonConvert.DeserializeObject(gSettings.token4Oauth)
                        Dim sbToken As String = objJSON("access_token").ToString()

                        ewsService.OAuthToken = New OAuthToken(sbToken)

                        ' Exchange2016 is set here, but the version block below can replace it.
                        ewsService.RequestServerVersion = Exchange.RequestServerVersion.Exchange2016

                    Else

                        Dim tmpCrypt As New CryptEncrypt
                        ' Both stored cloud values pass through PassWord_EnCrypt before becoming
                        ' the service credentials, so every non-OAuth cloud call builds a fresh
                        ' service at sUrl.
                        Dim myCloudUser As String = tmpCrypt.PassWord_EnCrypt(mySettingsOof.INI_CloudServerUser)
                        Dim myCloudPassword As String = tmpCrypt.PassWord_EnCrypt(mySettingsOof.INI_CloudServerPass)

                        Log.Debug("Create new Service with myCloudUser, myCloudPassword - URL: {0}", sUrl)

                        Dim ctNwCred As System.Net.NetworkCredential = New System.Net.NetworkCredential(myCloudUser, myCloudPassword)
                        ewsService = New Service(sUrl, ctNwCred)

                    End If
                Else
                    ' For non-cloud users an existing service is reused unchanged. Its URL stays
                    ' the one from the call that first created it.
                    If ewsService Is Nothing Then
                        ewsService = New Service(sUrl, ctCredentials)
                    End If

                End If

                ' A proxy is set up when either a proxy server or a protocol is configured. With a
                ' port, the proxy address is the protocol string followed by the server string,
                ' with the port converted to Int32. Otherwise only the protocol string is used as
                ' the address.
                If Not String.IsNullOrEmpty(mySettingsOof.INI_ProxyServer) Or Not String.IsNullOrEmpty(mySettingsOof.INI_ProxyProtocol) Then

                    Dim ctWebProxy As System.Net.WebProxy = Nothing

                    If Not String.IsNullOrEmpty(mySettingsOof.INI_ProxyPort.ToString) Then
                        ctWebProxy = New System.Net.WebProxy(mySettingsOof.INI_ProxyProtocol & mySettingsOof.INI_ProxyServer, System.Convert.ToInt32(mySettingsOof.INI_ProxyPort))
                    Else
                        ctWebProxy = New System.Net.WebProxy(mySettingsOof.INI_ProxyProtocol, True)
                    End If

                    ' Proxy credentials come from the stored proxy user and password after
                    ' PassWord_EnCrypt. Without a proxy user, the process's default credentials go
                    ' to the proxy.
                    If Not String.IsNullOrEmpty(mySettingsOof.INI_ProxyServerUser) Then
                        Dim tmpCrypt As New CryptEncrypt
                        Dim myCloudUser As String = tmpCrypt.PassWord_EnCrypt(mySettingsOof.INI_ProxyServerUser)
                        Dim myCloudPassword As String = tmpCrypt.PassWord_EnCrypt(mySettingsOof.INI_ProxyServerPass)
                        Dim myNetworkCredential As System.Net.NetworkCredential = New System.Net.NetworkCredential(myCloudUser, myCloudPassword)

                        ctWebProxy.Credentials = myNetworkCredential
                    Else
                        ctWebProxy.Credentials = System.Net.CredentialCache.DefaultCredentials
                    End If

                    ' Local addresses bypass the proxy in both construction cases.
                    ctWebProxy.BypassProxyOnLocal = True

                    If ctWebProxy IsNot Nothing Then
                        ewsService.Proxy = ctWebProxy
                    End If
                    Log.Debug($"Setting Protocoll: {mySettingsOof.INI_ProxyProtocol} Server: {mySettingsOof.INI_ProxyServer}")
                End If


                ' A saved version is reapplied only for cloud users with a value above -1. Every
                ' other case starts from Exchange2016 and is then set from a fixed configuration
                ' or from the server probe.
                If gSettings.rRequestServerVersion > -1 AndAlso bIsCloudUser <> False Then

                    Dim rqV As RequestServerVersion = CType(gSettings.rRequestServerVersion, RequestServerVersion)

                    Log.Debug($"SavedExchangeVersion: {gSettings.rRequestServerVersion} - {rqV}")

                    ewsService.RequestServerVersion = rqV

                    ' The X-AnchorMailbox header and the impersonation identity are always set
                    ' together for the same address, here and wherever the mailbox changes later.
                    ewsService.Headers.Item("X-AnchorMailbox") = sMailbox
                    ewsService.ExchangeImpersonation = New Identity(sMailbox)
                Else
                    ewsService.RequestServerVersion = RequestServerVersion.Exchange2016

                    Log.Debug($"Setting impersonation to {sMailbox}")
                    ewsService.Headers.Item("X-AnchorMailbox") = sMailbox
                    ewsService.ExchangeImpersonation = New Identity(sMailbox)

                    ' When a fixed version is configured, the value assigned last, the configured
                    ' one, is what the service keeps.
                    If mySettingsOof.INI_FixExchangeVersion > -1 Then
                        Dim rqV As RequestServerVersion = CType(mySettingsOof.INI_FixExchangeVersion, RequestServerVersion)

                        Log.Debug($"FixExchangeVersion: {mySettingsOof.INI_FixExchangeVersion} - {rqV}")

                        ewsService.RequestServerVersion = HandleExchangeVersion(majorVersion, minorVersion, majorBuildNumber, minorBuildNumber)
                        ewsService.RequestServerVersion = rqV
                    Else
                        Log.Debug($"Get restriction for Server-Version")

                        Dim filterEquals As New IsEqualTo(FolderPropertyPath.FolderClass, FolderClass.MailFolder)

                        Log.Debug($"Get restriction for Server-Version 1")
                        ' This probe runs with impersonation already set. HandleExchangeVersion
                        ' maps the reported major, minor and build numbers to the enum. If the
                        ' probe returns Nothing, Exchange2016 stays in place.
                        Dim folders As FindFolderResponse = ewsService.FindFolder(StandardFolder.PublicFolders, filterEquals)
                        Log.Debug($"Get restriction for Server-Version 2")

                        If folders IsNot Nothing Then
                            Log.Debug($"Get restriction for Server-Version 3")

                            majorVersion = folders.ServerVersionInfo.MajorVersion
                            minorVersion = folders.ServerVersionInfo.MinorVersion
                            majorBuildNumber = folders.ServerVersionInfo.MajorBuildNumber
                            minorBuildNumber = folders.ServerVersionInfo.MinorBuildNumber

                            Log.Debug($"InitSession2010 - Major: {majorVersion} Minor: {minorVersion} MajorBuild: {majorBuildNumber} MinorBuild {minorBuildNumber}")

                            ewsService.RequestServerVersion = HandleExchangeVersion(majorVersion, minorVersion, majorBuildNumber, minorBuildNumber)
                        End If

                        Log.Debug($"Get restriction for Server-Version 4")
                    End If
                End If

                ewsService.KeepAlive = bKeepAlive
                Log.Debug("InitSession2010 - NWCRED 2")

                ' The version saved here is read from the service after all adjustments. A later
                ' cloud call can then reuse it without probing, unless the same-URL reset cleared
                ' it.
                If ewsMailbox Is Nothing Then
                    ewsMailbox = New Mailbox(sMailbox)
                    Log.Debug("InitSession2010 - NWCRED 3")
                    gSettings.rRequestServerVersion = CInt(ewsService.RequestServerVersion)
                End If
            End If


            ' Both credential paths end here. If impersonation is set but targets another address,
            ' the header and identity are switched to sMailbox. A service without impersonation
            ' skips this block.
            If ewsService.ExchangeImpersonation IsNot Nothing Then
                If ewsService.ExchangeImpersonation.PrimarySmtpAddress <> sMailbox Then
                    Log.Trace($"CHECKMAILBOX Setting impersonation to {sMailbox}")
                    ewsService.Headers.Item("X-AnchorMailbox") = sMailbox
                    ewsService.ExchangeImpersonation = New Identity(sMailbox)
                    Log.Trace($"CHECKMAILBOX Setting impersonation DONE to {sMailbox}")
                End If
            End If

            ' The address comparison ignores case. A differing ewsMailbox is replaced and
            ' impersonation is set, which also covers the default-credential path where
            ' impersonation was never set before.
            If ewsMailbox.EmailAddress.ToLower() <> sMailbox.ToLower Then

                Log.Trace($"InitSession2010 - SET new EWSMailBox")
                ewsMailbox = New Mailbox(sMailbox)

                Log.Trace($"InitSession2010 - SET new EWSMailBox-Impersonation")

                ewsService.Headers.Item("X-AnchorMailbox") = sMailbox
                ewsService.ExchangeImpersonation = New Identity(sMailbox)
            End If

            ' Server time zones are fetched only while the gSettings cache is empty. A new service
            ' or mailbox does not refresh them.
            If gSettings.ewsServiceServerTimezones Is Nothing Then
                Log.Trace($"GetServerTimeZones {Now()}")
                Dim ewsServiceServerTimezones As Exchange.GetServerTimeZonesResponse = ewsService.GetServerTimeZones
                gSettings.ewsServiceServerTimezones = ewsServiceServerTimezones.TimeZoneDefinitions
            End If

            Log.Debug($"EXIT InitSession 2010 {Now()}")
        Catch ex As Exception
            ' Clearing ewsService means the next call cannot take the early exit and rebuilds the
            ' session. LastMailBox and ewsMailbox keep their values.
            Log.Error("InitSession2010: " & sMailbox & " - " & ex.ToString)

            ewsService = Nothing
            Throw New Exception($"ERROR InitSession2010: {sMailbox} - {ex.ToString}")
        End Try

        Log.Debug("Leave Initsession - Return True")
        Return True
    End Function

End Class
