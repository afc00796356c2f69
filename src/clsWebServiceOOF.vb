' Builds and caches the Independentsoft.Exchange EWS connections that this partial class uses to
' reach mailboxes. InitServiceMailbox fills the shared myServiceService and myServiceMailbox. It
' reuses a service that still answers; otherwise it picks an endpoint and credentials in one of
' three ways: a cloud user and password with Office 365 autodiscover, a cloud OAuth token fetched
' through WebRequestToken and WebRequestPage, or network credentials with optional AD
' autodiscover. It then applies the proxy, the request version and the cached server time zones.
' AuthenticateExternalUser2010 replaces the ewsService and ewsMailbox pair for one mailbox, and
' LogOnAnotherMailBoxWithDefCred builds a local service for another mailbox and checks access by
' reading its inbox. All three read gSettings and mySettingsOof, and each writes the endpoint it
' chose to CurrentServer.
Imports System.IO
Imports System.Web.Services
Imports System.Xml.Serialization
Imports System.ServiceModel
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Web.Services.Protocols
Imports System.DirectoryServices
Imports System.Security.Claims
Imports Commons
Imports OOF_Web.API.Models
Imports System.ComponentModel
Imports System.Web.Script.Serialization
Imports Independentsoft.Exchange
Imports Independentsoft

Partial Public Class clsWebService

    ' Define the log object for this class. 


    Public Function InitServiceMailbox() As Boolean
        ' Holds the token-authenticated service built in the OAuth branch. It replaces a
        ' credential-based service only when it was actually created.
        Dim myOAuthService As Independentsoft.Exchange.Service = Nothing
        ' These four numbers stay 0 unless the FindFolder version probe below succeeds. They are
        ' then passed to HandleExchangeVersion.
        Dim ServerMajorVersion As Integer = 0
        Dim ServerMinorVersion As Integer = 0
        Dim ServerMajorBuildNumber As Integer = 0
        Dim ServerMinorBuildNumber As Integer = 0
        ' Set only in the network-credential branch. On the cloud and OAuth paths it is still
        ' Nothing when handed to InitTimer.
        Dim myNWCredentials As Net.NetworkCredential = Nothing
        ' OAuth counts only when the CIP check passed and UseOauth is on; either flag alone is not
        ' enough.
        Dim bUseOauth As Boolean = False
        ' Set by the cloud-credential and OAuth branches. Later, when UseOauth is False, it
        ' selects the cloud-credential constructor instead of the network-credential one.
        Dim bUseImpersonation As Boolean = False
        If gSettings.GlobalSettings.IsCIPVerified = True AndAlso gSettings.GlobalSettings.UseOauth = True Then
            bUseOauth = True
        End If

        ' A stored token that is no longer valid drops the cached service. The full setup below
        ' then runs again, and in cloud OAuth mode that setup fetches a fresh token.
        If bUseOauth = True AndAlso gSettings.token4Oauth IsNot Nothing Then
            If gSettings.TokenIsStillValid = False Then
                ' Renew Token

                Me.myServiceService = Nothing
            End If
        End If

        ' Check if alerady exist
        Try
            ' Cheap liveness probe. Any exception from GetFolder discards the cached service, so a
            ' stale or unauthorised connection is rebuilt rather than reused.
            If myServiceService IsNot Nothing Then
                Dim dummy1 As Independentsoft.Exchange.Folder = myServiceService.GetFolder(StandardFolder.Inbox)
            End If
        Catch ex2 As Exception
            ' Possibly old
            Me.myServiceService = Nothing
        End Try


        ' A cached service that survived the probe is returned as is. The proxy, version, time
        ' zone and InitTimer steps below are not repeated for it.
        If myServiceService IsNot Nothing Then
            Return True
        End If


        Try


            ' ServicePointManager.SecurityProtocol is process-wide, so this setting also affects
            ' every other connection the process opens afterwards.
            If UseTLS12 Then
                Log.Debug(String.Format("Protocol need set to : {0}", "TLS 1.2"))
                System.Net.ServicePointManager.SecurityProtocol = DirectCast(Tls12, SecurityProtocolType)
                Log.Debug(String.Format("Protocol is set to : {0}", "TLS 1.2"))
            End If

            ' A non-empty OtherServer overrides the configured ExchangeServer for every endpoint
            ' built from sExchServer below.
            Dim sExchServer As String = gSettings.GlobalSettings.ExchangeServer

            If Not String.IsNullOrEmpty(OtherServer) Then
                sExchServer = OtherServer
            End If

            Dim myCredentials As Net.NetworkCredential = Nothing
            Dim myEndPoint As String = String.Empty
            Dim bUseCloudCred As Boolean = False

            ' Both inner tests reduce to the same outcome: cloud credentials are used exactly when
            ' cloud mode is on and UseOauth is off. For example, CloudMode True with UseOauth
            ' False gives True whatever IsCIPVerified is.
            If mySettingsOof.INI_CloudMode = False Then
                bUseCloudCred = False
            Else
                If gSettings.GlobalSettings.IsCIPVerified = True AndAlso gSettings.GlobalSettings.UseOauth = False Then
                    bUseCloudCred = True
                End If
                If mySettingsOof.INI_CloudMode = True AndAlso gSettings.GlobalSettings.UseOauth = False Then
                    bUseCloudCred = True
                End If
            End If

            If bUseCloudCred = True Then

                Dim sAutoEndPoint As String = String.Empty
                Dim CredHelper As New CryptEncrypt

                ' The stored cloud user and password pass through PassWord_EnCrypt before they
                ' become credentials. The resulting user string also serves as the mailbox address
                ' for autodiscover.
                Dim cuser As String = CredHelper.PassWord_EnCrypt(mySettingsOof.INI_CloudServerUser)
                Dim cpw As String = CredHelper.PassWord_EnCrypt(mySettingsOof.INI_CloudServerPass)
                myCredentials = New Net.NetworkCredential(cuser, cpw)

                ' The configured cloud host is used directly only when MultiServer is off. The
                ' scheme comes from UseSSL2010 and the path is /ews/Exchange.asmx.
                If Not String.IsNullOrEmpty(mySettingsOof.INI_CloudServerServer) AndAlso gSettings.GlobalSettings.MultiServer = False Then
                    sAutoEndPoint = IIf(gSettings.GlobalSettings.UseSSL2010 = True, "https", "http") & "://" & mySettingsOof.INI_CloudServerServer & "/ews/Exchange.asmx"
                Else
                    ' We need Autodiscover here normally not needed but IAP Server can be wrong in this case
                    Try
                        ' If autodiscover throws, the fixed Office 365 EWS endpoint is used. If it
                        ' returns Nothing without throwing, the second autodiscover host below is
                        ' tried.
                        sAutoEndPoint = GetOffice365Server("https://autodiscover-s.outlook.com/Autodiscover/Autodiscover.xml", myCredentials, cuser)
                    Catch ex As Exception
                        Log.Error(String.Format("ERROR in Autodiscover: {0}", ex.Message))
                        sAutoEndPoint = "https://outlook.office365.com/EWS/Exchange.asmx"
                    End Try
                End If

                ' Only a Nothing result triggers this second autodiscover attempt; an empty string
                ' does not.
                If sAutoEndPoint Is Nothing Then
                    sAutoEndPoint = GetOffice365Server("https://autodiscover-s.outlook.de/Autodiscover/Autodiscover.xml", myCredentials, cuser)
                End If

                ' This is the last fallback, used when both autodiscover lookups returned Nothing.
                If sAutoEndPoint Is Nothing Then
                    ' PWS only fallback
                    sAutoEndPoint = "https://outlook.office365.com/EWS/Exchange.asmx"
                    Log.Debug(String.Format("SET MANUALLY because is nothing - Autodiscover URL: {0}", sAutoEndPoint))
                End If

                myEndPoint = sAutoEndPoint
                Log.Debug(String.Format("InitServiceMailbox Autodiscover URL: {0}", myEndPoint))
                ' On this path the flag only steers the constructor choice below. No
                ' ExchangeImpersonation identity is set on the resulting service.
                bUseImpersonation = True
            Else
                myOAuthService = Nothing
                ' The token path requires cloud mode, a passed CIP check and UseOauth all at once.
                ' Otherwise control falls through to network credentials, even in cloud mode with
                ' OAuth selected but CIP unverified.
                If mySettingsOof.INI_CloudMode = True AndAlso gSettings.GlobalSettings.IsCIPVerified = True AndAlso gSettings.GlobalSettings.UseOauth = True Then
                    ' We have CIP - Verified and Setting OAUTH = True, we can auth with token - NO OAUTH2 alreay do app regs!
                    Try
                        Dim CredHelper As New CryptEncrypt
                        ' Both stored values pass through PassWord_EnCrypt and are written to
                        ' GlobalSettings. WebRequestPage below is built from those GlobalSettings
                        ' fields rather than from the locals.
                        Dim myWCCode As String = CredHelper.PassWord_EnCrypt(mySettingsOof.INI_CloudWCC)
                        Dim myCID As String = CredHelper.PassWord_EnCrypt(mySettingsOof.INI_CloudWCI)
                        gSettings.GlobalSettings.WebCode = myWCCode
                        gSettings.GlobalSettings.CustomerID = myCID

                        Dim cr As New WebRequestToken(myWCCode, myCID)
                        ' Any responseState other than "ok" aborts with the server's responseValue
                        ' as the message. The Catch below then wraps that message.
                        Dim oToken As RequestTypes.returnString = cr.GetToken(False)
                        If oToken.responseState <> "ok" Then
                            Throw New Exception(oToken.responseValue)
                        End If
                        Dim myToken As String = oToken.returnValue
                        Dim res As RequestTypes.returnCustomer
                        Dim dobj

                        ' The message is also added to ErrorMessages, so the reason is kept in
                        ' gSettings as well as in the log.
                        If myToken = "" OrElse myToken Is Nothing Then
                            Dim sss As String = "TOKEN is nothing! Login at CI-Cloud-Portal and make sure Token exist for Impersonation."
                            Log.Error(sss)
                            gSettings.ErrorMessages.Add(sss)
                            Throw New Exception(sss)
                        End If

                        Dim pr As New WebRequestPage(gSettings.GlobalSettings.WebCode, gSettings.GlobalSettings.CustomerID)
                        ' The customer record supplies the Office endpoint host. An empty value
                        ' falls back to the global Office 365 host.
                        res = pr.GetCustomerId()
                        If res.responseState <> "ok" Then
                            Throw New Exception(res.responseValue)
                        End If

                        Log.Debug("Office Endpoint from Request: {0}", res.customer_OfficeEndPoint)

                        If String.IsNullOrEmpty(res.customer_OfficeEndPoint) Then
                            res.customer_OfficeEndPoint = "outlook.office365.com"
                        End If

                        ' Two endpoints exist here. myEndPoint, built from sExchServer, goes to
                        ' CurrentServer and to the credential fallback, while the token service
                        ' talks to the customer's Office endpoint.
                        myEndPoint = IIf(gSettings.GlobalSettings.UseSSL2010 = True, "https", "http") & "://" & sExchServer & "/ews/Exchange.asmx"
                        myOAuthService = New Service(String.Format("https://{0}/EWS/Exchange.asmx", res.customer_OfficeEndPoint))
                        myOAuthService.RequestServerVersion = RequestServerVersion.Exchange2013
                        ' returnValue is JSON and only its access_token field becomes the
                        ' OAuthToken. The whole raw string is kept in token4Oauth, and it is that
                        ' field's non-Nothing state that enables the validity check at the top.
                        dobj = Newtonsoft.Json.JsonConvert.DeserializeObject(oToken.returnValue)
                        myOAuthService.OAuthToken = New OAuthToken(dobj("access_token").ToString)
                        gSettings.token4Oauth = myToken
                        gSettings.officeEndPoint = res.customer_OfficeEndPoint
                        bUseImpersonation = True
                        Log.Debug(String.Format("Setting impersonation to {0}", gSettings.GlobalSettings.EWSMail))
                        ' The anchor header and the impersonation identity both name EWSMail, so
                        ' requests act on that mailbox.
                        myOAuthService.Headers("X-AnchorMailbox") = gSettings.GlobalSettings.EWSMail
                        myOAuthService.ExchangeImpersonation = New Identity(gSettings.GlobalSettings.EWSMail)
                    Catch ex As Exception
                        ' Any failure in token preparation is rethrown with a fixed prefix and the
                        ' full exception text. The outer Catch keeps only the message.
                        Throw New Exception("Error in prepare OAUTH: " & ex.ToString)
                    End Try


                Else
                    ' Use Network Credentials ( AD / ADFS Autodiscover pp...) 
                    myNWCredentials = New Net.NetworkCredential(User, Password, Domain)

                    ' An empty EWSServerUrl is seeded once with the current host. Later non-AD
                    ' runs and InitTimer then have a server, and a value set earlier is never
                    ' overwritten.
                    If gSettings.GlobalSettings.EWSServerUrl = String.Empty Then
                        gSettings.GlobalSettings.EWSServerUrl = sExchServer
                    End If
                    ' With AD the current host is used; without AD the stored EWSServerUrl is
                    ' used, which may differ from sExchServer after an earlier run.
                    If ADConnected = True Then
                        Log.Debug(String.Format("InitServiceMailbox AD connected"))
                        myEndPoint = IIf(gSettings.GlobalSettings.UseSSL2010 = True, "https", "http") & "://" & sExchServer & "/ews/Exchange.asmx"
                    Else
                        Log.Debug(String.Format("InitServiceMailbox AD not connected"))
                        myEndPoint = IIf(gSettings.GlobalSettings.UseSSL2010 = True, "https", "http") & "://" & gSettings.GlobalSettings.EWSServerUrl & "/ews/Exchange.asmx"
                    End If

                    Log.Debug(String.Format("InitServiceMailbox url1: {0}", myEndPoint))
                    ' Really needed here - Autodiscover if active
                    If gSettings.GlobalSettings.MultiServer = True AndAlso ADConnected = True Then
                        Log.Debug(String.Format("InitServiceMailbox Autodiscover"))
                        Dim tempEndpoint As String = GetAutoDiscoverOutlookInfoNWCred(myNWCredentials, sExchServer, gSettings.GlobalSettings.EWSMail)
                        If Not String.IsNullOrEmpty(tempEndpoint) Then
                            myEndPoint = tempEndpoint.Replace("|iscloud", "")
                        End If
                    End If

                End If

            End If

            ' A live cached service has already returned above, so this block builds a new service
            ' on every call that reaches it.
            If ReferenceEquals(myServiceService, Nothing) Then
                CurrentServer = myEndPoint
                Log.Debug("InitServiceMailbox NWCRED 1 URL Exchange: " & myEndPoint)

                ' Use Modern OAuth here ( for Exchange Online or EWS)
                If gSettings.GlobalSettings.UseOauth = False AndAlso bUseImpersonation <> False Then
                    Log.Debug("InitServiceMailbox Use CloudCredentials")
                    ' We use THE a impersonation ANCHOR!!!
                    myServiceService = New Independentsoft.Exchange.Service(myEndPoint, myCredentials)
                    If myServiceService Is Nothing Then
                        myServiceService = New Independentsoft.Exchange.Service(myEndPoint, myCredentials)
                    End If
                ElseIf mySettingsOof.INI_CloudMode = True AndAlso gSettings.GlobalSettings.IsCIPVerified = True AndAlso gSettings.GlobalSettings.UseOauth = True Then
                    ' Impersonation with OAuth
                    If myOAuthService IsNot Nothing Then
                        ' The token service is adopted only if the OAuth branch built it.
                        ' Otherwise a credential service is created on the same myEndPoint.
                        Me.myServiceService = myOAuthService
                    End If

                    If myServiceService Is Nothing Then
                        ' Normal credentials only
                        Me.myServiceService = New Independentsoft.Exchange.Service(myEndPoint, myCredentials)
                    End If

                Else
                    Log.Debug("InitServiceMailbox Use Credential1")
                    Me.myServiceService = New Independentsoft.Exchange.Service(myEndPoint, myNWCredentials)
                End If

                If String.IsNullOrEmpty(mySettingsOof.INI_ProxyServer) = False Or String.IsNullOrEmpty(mySettingsOof.INI_ProxyProtocol) = False Then
                    Log.Debug(String.Format("Proxy not empty..."))
                    Dim ProxyServer As WebProxy = Nothing
                    If String.IsNullOrEmpty(mySettingsOof.INI_ProxyPort.ToString) = False Then
                        ProxyServer = New WebProxy(mySettingsOof.INI_ProxyProtocol & mySettingsOof.INI_ProxyServer, Convert.ToInt32(mySettingsOof.INI_ProxyPort))
                    Else
                        ' In this branch the protocol setting alone serves as the proxy address,
                        ' with bypass for local addresses enabled.
                        ProxyServer = New WebProxy(mySettingsOof.INI_ProxyProtocol, True)
                    End If

                    ' Proxy credentials come from the stored user and password via
                    ' PassWord_EnCrypt. Without a stored user, the process's default credentials
                    ' are sent to the proxy.
                    If String.IsNullOrEmpty(mySettingsOof.INI_ProxyServerUser) = False Then
                        Dim CredHelper As New CryptEncrypt
                        Dim puser As String = CredHelper.PassWord_EnCrypt(mySettingsOof.INI_ProxyServerUser)
                        Dim ppw As String = CredHelper.PassWord_EnCrypt(mySettingsOof.INI_ProxyServerPass)
                        Dim myProxyCredentials As New Net.NetworkCredential(puser, ppw)
                        ProxyServer.Credentials = myProxyCredentials
                    Else
                        ' use Default Credentials
                        ProxyServer.Credentials = CredentialCache.DefaultCredentials
                    End If

                    ProxyServer.BypassProxyOnLocal = True
                    If ProxyServer IsNot Nothing Then
                        Me.myServiceService.Proxy = ProxyServer
                    End If
                    Log.Debug(String.Format("Setting Protocoll: {0} Server: {1}", mySettingsOof.INI_ProxyProtocol, mySettingsOof.INI_ProxyServer))
                End If

                ' A value of 0 or more is cast directly to the RequestServerVersion enum and the
                ' probe is skipped. A value of -1 or less means the version is detected from the
                ' server.
                If mySettingsOof.INI_FixExchangeVersion > -1 Then
                    Dim ForceExchangeVersion As Independentsoft.Exchange.RequestServerVersion = Exchange.RequestServerVersion.Exchange2010
                    ForceExchangeVersion = CType(mySettingsOof.INI_FixExchangeVersion, Exchange.RequestServerVersion)
                    Log.Debug(String.Format("FixExchangeVersion: {0} - {1}", mySettingsOof.INI_FixExchangeVersion, ForceExchangeVersion))
                    Me.myServiceService.RequestServerVersion = ForceExchangeVersion
                Else
                    Log.Debug(String.Format("InitServiceMailbox - Get restriction for Server-Version"))

                    ' FindFolder on the mailbox root is used only as a probe: its response carries
                    ' ServerVersionInfo, and the folders it returns are not used.
                    Dim SVersion As New IsEqualTo(FolderPropertyPath.FolderClass, FolderClass.MailFolder)

                    Log.Debug(String.Format("InitServiceMailbox - Get restriction for Server-Version 1"))

                    Dim rtResult As Exchange.FindFolderResponse = Nothing
                    Try
                        rtResult = myServiceService.FindFolder(StandardFolder.MailboxRoot, SVersion)
                    Catch ex As Exception
                        Dim ErrMessage As String = String.Format("ERROR InitServiceMailbox: {0}- Get restriction for Server-Version ex: {1}", gSettings.GlobalSettings.EWSMail, ex.ToString)
                        Try
                            ErrMessage &= " - " & gSettings.GlobalSettings.CustomerID
                        Catch exi As Exception

                        End Try

                        Log.Error(ErrMessage)
                        gSettings.ErrorMessages.Add(ErrMessage)
                    End Try

                    Log.Debug(String.Format("InitServiceMailbox - Get restriction for Server-Version 2"))

                    If rtResult IsNot Nothing Then
                        Log.Debug(String.Format("InitServiceMailbox - Get restriction for Server-Version 3"))
                        ServerMajorVersion = rtResult.ServerVersionInfo.MajorVersion
                        ServerMinorVersion = rtResult.ServerVersionInfo.MinorVersion
                        ServerMajorBuildNumber = rtResult.ServerVersionInfo.MajorBuildNumber
                        ServerMinorBuildNumber = rtResult.ServerVersionInfo.MinorBuildNumber
                        Dim Smess As String = String.Format("InitServiceMailbox - Major: {0} Minor: {1} MajorBuild: {2} MinorBuild {3}", ServerMajorVersion, ServerMinorVersion, ServerMajorBuildNumber, ServerMinorBuildNumber)
                        Log.Info(Smess)
                    End If

                    Log.Debug(String.Format("InitServiceMailbox - Get restriction for Server-Version 4"))


                End If

                ' Sets the final request version when no fixed version is configured. With a
                ' failed probe, all four numbers passed are still 0.
                If mySettingsOof.INI_FixExchangeVersion <= -1 Then
                    Me.myServiceService.RequestServerVersion = HandleExchangeVersion(ServerMajorVersion, ServerMinorVersion, ServerMajorBuildNumber, ServerMinorBuildNumber)
                End If

                Log.Debug(String.Format("GetServerTimeZones {0}", Now))
                Try
                    If Not gSettings Is Nothing Then
                        ' Server time zones are fetched once and cached in gSettings. A failure is
                        ' logged only at debug level and leaves the cache Nothing, so the next
                        ' initialisation tries again.
                        If gSettings.myServiceServerTimezones Is Nothing Then
                            Dim TZResponse As GetServerTimeZonesResponse = myServiceService.GetServerTimeZones()
                            gSettings.myServiceServerTimezones = TZResponse.TimeZoneDefinitions
                        End If
                    End If

                Catch ex As Exception
                    Log.Debug(String.Format("ERROR: " & ex.ToString))
                End Try

            End If

            ' The mailbox object is created only when absent, so a later rebuild of the service
            ' keeps the existing mailbox object.
            If ReferenceEquals(myServiceMailbox, Nothing) Then
                Log.Debug("InitServiceMailbox servicemailbox set to: " & gSettings.GlobalSettings.EWSMail)
                Me.myServiceMailbox = New Independentsoft.Exchange.Mailbox(gSettings.GlobalSettings.EWSMail)
            End If

            Log.Debug("Leave InitServiceMailbox - Return True " & Now)

            ' InitTimer runs after every rebuild but not on the early return for a live cached
            ' service. It receives myNWCredentials, which is Nothing outside the
            ' network-credential path.
            InitTimer(gSettings.GlobalSettings.EWSServerUrl, gSettings.GlobalSettings.ExchangeServer, myNWCredentials, gSettings.GlobalSettings.UseSSL2010)
            Return True

        Catch ex As Exception

            ' Both branches rethrow a new Exception carrying only the message. The 401 case
            ' differs only in logging the short message instead of the full exception text.
            If ex.Message.Contains("(401)") Then
                Log.Error("ERROR " & ex.Message)
                Throw New Exception(ex.Message)
            End If
            Log.Error(ex.ToString)
            Throw New Exception(ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Performs an active logon through EWS Impersonation to authenticate the external user
    ''' </summary>
    ''' <param name="sMailbox">Mailbox to impersonate</param>
    ''' <param name="useWIA">Integrated Windows Auth?</param>
    ''' <returns>Returns True upon successful impersonation</returns>
    ''' <remarks>It throws an exception upon failure or giving error codes</remarks>
    Public Function AuthenticateExternalUser2010(ByVal sMailbox As String, ByVal useWIA As Boolean) As Boolean

        ' The method only builds the service and mailbox objects and sets KeepAlive; it issues no
        ' mailbox operation itself. An empty address is rejected before any work.
        Try
            If String.IsNullOrEmpty(sMailbox) Then
                Throw New Exception("AuthenticateExternalUser2010 - Empty E-Mail Adress! Check Active Directory settings.")
            End If

            Dim sExchServer As String = gSettings.GlobalSettings.ExchangeServer

            If Not String.IsNullOrEmpty(OtherServer) Then
                sExchServer = OtherServer
            End If

            ' With integrated auth the process's default credentials are used. Otherwise an
            ' explicit NetworkCredential is built from User, Password and Domain.
            If useWIA Then

                Dim oCredentials As ICredentials = CredentialCache.DefaultCredentials
                Dim sWebServer As String = String.Empty
                sWebServer = IIf(gSettings.GlobalSettings.UseSSL2010 = True, "https", "http") & "://" & sExchServer & "/ews/Exchange.asmx"
                Log.Debug("AuthenticateExternalUser2010 - DEFCRED URL Exchange: " & sWebServer)

                ' Autodiscover replaces the built URL only when MultiServer and AD are both
                ' active.
                If gSettings.GlobalSettings.MultiServer = True AndAlso ADConnected = True Then
                    sWebServer = GetAutoDiscoverOutlookInfoICred(oCredentials, sExchServer, sMailbox)
                End If

                CurrentServer = sWebServer
                ewsService = New Independentsoft.Exchange.Service(sWebServer, oCredentials)
                Log.Debug("AuthenticateExternalUser2010 - DEFCRED 1")
                ' KeepAlive follows the class's bKeepAlive setting for this replacement service.
                ewsService.KeepAlive = bKeepAlive
                Log.Debug("AuthenticateExternalUser2010 - DEFCRED 2")
                ewsMailbox = New Independentsoft.Exchange.Mailbox(sMailbox)
                Log.Debug("AuthenticateExternalUser2010 - DEFCRED 3")

            Else

                Dim oCredentials As New System.Net.NetworkCredential(User, Password, Domain)
                Dim sWebServer As String = String.Empty
                sWebServer = IIf(gSettings.GlobalSettings.UseSSL2010 = True, "https", "http") & "://" & sExchServer & "/ews/Exchange.asmx"

                If gSettings.GlobalSettings.MultiServer = True AndAlso ADConnected = True Then
                    ' In the network-credential branch the "|iscloud" suffix that autodiscover can
                    ' append is removed before the URL is used.
                    sWebServer = GetAutoDiscoverOutlookInfoNWCred(oCredentials, sExchServer, sMailbox).Replace("|iscloud", "")
                End If

                CurrentServer = sWebServer
                Log.Debug("AuthenticateExternalUser2010 - NWCRED URL Exchange: " & sWebServer)
                ewsService = New Independentsoft.Exchange.Service(sWebServer, oCredentials)
                Log.Debug("AuthenticateExternalUser2010 - NWCRED 1")
                ewsService.KeepAlive = bKeepAlive
                Log.Debug("AuthenticateExternalUser2010 - NWCRED 2")
                ewsMailbox = New Independentsoft.Exchange.Mailbox(sMailbox)
                Log.Debug("AuthenticateExternalUser2010 - NWCRED 3")

            End If

        Catch ex As Exception

            ' Any failure is rethrown as a plain Exception with only the original message.
            Throw (New Exception(ex.Message.ToString))
        End Try

        Log.Debug("Leave AuthenticateExternalUser2010 - Return True")
        Return True
    End Function

    ''' <summary>
    ''' Performs EWS Impersonation with DEFAULT CREDENTIALS
    ''' </summary>
    ''' <param name="sMailbox">Mailbox to impersonate</param>
    ''' <returns>Returns True upon successful impersonation</returns>
    ''' <remarks></remarks>
    Public Function LogOnAnotherMailBoxWithDefCred(ByVal sUser As String, ByVal sPass As String, ByVal sDomain As String, ByVal sMailbox As String) As Boolean
        ' Despite the name, default credentials are used only when sUser is empty. That path sets
        ' no proxy and no impersonation.
        Try
            Dim pNewMailbox As Independentsoft.Exchange.Mailbox = Nothing
            Dim pNewServer As Independentsoft.Exchange.Service = Nothing

            ' An empty user selects the process's default credentials. This path always uses the
            ' configured ExchangeServer and ignores OtherServer.
            If String.IsNullOrEmpty(sUser) = True Then

                Dim oCredentials As ICredentials = CredentialCache.DefaultCredentials
                Dim sExchServer As String = gSettings.GlobalSettings.ExchangeServer
                Dim sWebServer As String = String.Empty
                sWebServer = IIf(gSettings.GlobalSettings.UseSSL2010 = True, "https", "http") & "://" & sExchServer & "/ews/Exchange.asmx"
                Log.Debug("LogOnAnotherMailBoxWithDefCred - DEFCRED URL Exchange: " & sWebServer)
                ' Autodiscover errors are swallowed and the built URL stays in use.
                If gSettings.GlobalSettings.MultiServer = True Then
                    Try
                        If ADConnected = True Then
                            sWebServer = GetAutoDiscoverOutlookInfoICred(oCredentials, sExchServer, sMailbox)
                        End If
                    Catch ex As Exception

                    End Try
                End If

                CurrentServer = sWebServer
                pNewServer = New Independentsoft.Exchange.Service(sWebServer, oCredentials)
                pNewMailbox = New Independentsoft.Exchange.Mailbox(sMailbox)

            Else
                Dim oCredentials As Net.NetworkCredential = Nothing
                ' The domain is optional: without one, the credential carries only the user and
                ' password.
                If String.IsNullOrEmpty(sDomain) = False Then
                    oCredentials = New System.Net.NetworkCredential(sUser, sPass, sDomain)
                Else
                    oCredentials = New System.Net.NetworkCredential(sUser, sPass)
                End If

                Dim sExchServer As String = gSettings.GlobalSettings.ExchangeServer
                Dim sWebServer As String = String.Empty
                sWebServer = IIf(gSettings.GlobalSettings.UseSSL2010 = True, "https", "http") & "://" & sExchServer & "/ews/Exchange.asmx"
                Dim bCloud As Boolean = False
                ' The cloud flag starts from the configured host name, matched case-insensitively.
                ' Autodiscover can also set it, through the suffix: for example, a result of
                ' "x|iscloud" marks the user as cloud and leaves "x" as the URL.
                If sWebServer.ToLower.Contains("outlook.office") Then
                    bCloud = True
                End If
                If sWebServer.ToLower.Contains("partner.outlook.cn") Then
                    bCloud = True
                End If
                Log.Debug("LogOnAnotherMailBoxWithDefCred - NWCRED URL Exchange: " & sWebServer)
                If gSettings.GlobalSettings.MultiServer = True Then
                    Try
                        If ADConnected = True Then
                            Dim AutoResult As String = GetAutoDiscoverOutlookInfoNWCred(oCredentials, sExchServer, sMailbox)
                            ' A Nothing result throws on ToLower and is swallowed by the Catch
                            ' below, which leaves the built URL and the host-based cloud flag
                            ' unchanged.
                            If AutoResult.ToLower.EndsWith("|iscloud") Then
                                bCloud = True
                            End If
                            If Not String.IsNullOrEmpty(AutoResult) Then
                                sWebServer = AutoResult.Replace("|iscloud", "")
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                End If

                ' The cloud flag is written onto the selected user in gSettings. Both outcomes are
                ' logged at error level.
                If Not gSettings.mySelected_user Is Nothing Then
                    Log.Error("LogOnAnotherMailBoxWithDefCred - SET IsCloudUser (NEW): " & bCloud)
                    gSettings.mySelected_user.IsCloudUser = bCloud
                Else
                    Log.Error("LogOnAnotherMailBoxWithDefCred - mySelectedUser is NOTHING. Can't set IsCloudUser")
                End If
                CurrentServer = sWebServer
                pNewServer = New Service(sWebServer, oCredentials)
                ' This is the same proxy setup as in InitServiceMailbox, applied only to the local
                ' service and not to the shared one.
                If String.IsNullOrEmpty(mySettingsOof.INI_ProxyServer) = False Or String.IsNullOrEmpty(mySettingsOof.INI_ProxyProtocol) = False Then
                    Dim ProxyServer As WebProxy = Nothing
                    If String.IsNullOrEmpty(mySettingsOof.INI_ProxyPort.ToString) = False Then
                        ProxyServer = New WebProxy(mySettingsOof.INI_ProxyProtocol & mySettingsOof.INI_ProxyServer, Convert.ToInt32(mySettingsOof.INI_ProxyPort))
                    Else
                        ProxyServer = New WebProxy(mySettingsOof.INI_ProxyProtocol, True)
                    End If

                    If String.IsNullOrEmpty(mySettingsOof.INI_ProxyServerUser) = False Then
                        Dim CredHelper As New CryptEncrypt
                        Dim puser As String = CredHelper.PassWord_EnCrypt(mySettingsOof.INI_ProxyServerUser)
                        Dim ppw As String = CredHelper.PassWord_EnCrypt(mySettingsOof.INI_ProxyServerPass)
                        Dim myProxyCredentials As New Net.NetworkCredential(puser, ppw)
                        ProxyServer.Credentials = myProxyCredentials
                    Else
                        ' use Default Credentials
                        ProxyServer.Credentials = CredentialCache.DefaultCredentials
                    End If

                    ProxyServer.BypassProxyOnLocal = True
                    If ProxyServer IsNot Nothing Then
                        pNewServer.Proxy = ProxyServer
                    End If
                    Log.Debug(String.Format("LogOnAnotherMailBoxWithDefCred - Setting Protocoll: {0} Server: {1}", mySettingsOof.INI_ProxyProtocol, mySettingsOof.INI_ProxyServer))
                End If
                Log.Debug(String.Format("LogOnAnotherMailBoxWithDefCred - LogOnAnotherMailBoxWithDefCred - SET new EWSMailBox"))
                pNewMailbox = New Independentsoft.Exchange.Mailbox(sMailbox)
                Log.Debug(String.Format("LogOnAnotherMailBoxWithDefCred - LogOnAnotherMailBoxWithDefCred - SET new EWSMailBox-Impersonation"))
                ' Impersonation and the anchor header are set only on the explicit-credential
                ' path.
                pNewServer.Headers("X-AnchorMailbox") = sMailbox
                pNewServer.ExchangeImpersonation = New Identity(sMailbox)

            End If

            ' Try FolderStuff
            Dim sRemoteInbox As StandardFolderId = New StandardFolderId(StandardFolder.Inbox, pNewMailbox)
            Dim iRestItsRead As New IsEqualTo(MessagePropertyPath.IsRead, False)
            Dim rests As New List(Of Independentsoft.Exchange.Restriction)
            Dim findIJustMade As Independentsoft.Exchange.FindItemResponse = Nothing
            Dim iOffset As Integer = 0

            Do

                Dim paging As New Independentsoft.Exchange.IndexedPageView(iOffset, IndexBasePoint.Beginning, 10)

                ' The restriction list is never filled, so FindItem runs on every pass.
                If rests.Count = 0 Then
                    findIJustMade = pNewServer.FindItem(sRemoteInbox, MessagePropertyPath.AllPropertyPaths, paging)
                End If


                For j As Integer = 0 To findIJustMade.Items.Count - 1

                    ' break out of the loop
                    Return True


                Next

                ' Paging stops once the returned offset reaches the total. Otherwise the offset
                ' advances and BgwInfo reports offset and total as progress.
                If findIJustMade.IndexedPagingOffset >= findIJustMade.TotalItemsInView Then
                    Exit Do
                End If

                iOffset = findIJustMade.IndexedPagingOffset

                RaiseEvent BgwInfo(findIJustMade.IndexedPagingOffset, findIJustMade.TotalItemsInView)

            Loop While True

            Return True

        Catch ex1 As Independentsoft.Exchange.Autodiscover.AutodiscoverException
            Log.Error("LogOnAnotherMailBoxWithDefCred ADE: " & ex1.Message)
            Throw (New Exception(ex1.Message.ToString))

        Catch ex As WebException
            Log.Error("LogOnAnotherMailBoxWithDefCred WE: " & ex.Message)
            Throw (New Exception(ex.Message.ToString))
        End Try
    End Function

End Class
