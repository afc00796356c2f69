' Wraps OAuth2 sign-in and directory Graph REST calls for whichever Azure cloud is selected.
' Setting AzureCloud swaps the endpoint and credential record that every URL builder and token
' request reads, so set it before calling anything else. Two app registrations are used: the main
' app's credentials for the plain authorize and token calls, and an updater app's credentials for
' the updater variants, which are retried through DoWithAttemts. Each Graph read creates its own
' WebClient carrying a bearer token. Collection reads pass the first page to RequestNextLink,
' which follows odata.nextLink and returns one merged {"value":[...]} JSON string.
Imports System.IO
Imports System.Net
Imports System.Web
Imports galnetix.Data.Models
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports NLog

Public Class MicrosoftApi
    ''' <summary>
    ''' The default is the commercial cloud, and _azureEndpoints below is initialised for the same
    ''' cloud so the two agree until the AzureCloud setter changes both.
    ''' </summary>
    Private _azureType As AzureCloudType = AzureCloudType.AzureCloud  'default Commercial Azure cloud
    ''' <summary>
    ''' Holds the host names and client credentials for the current cloud. Only the AzureCloud
    ''' setter replaces it, so every read-only property below follows the selected cloud.
    ''' </summary>
    Private _azureEndpoints As AzureCloudEndpoint = AzureCloudEndpoint.GetAzureCloudEndpoint(AzureCloudType.AzureCloud)
    Private Shared Log As Logger = LogManager.GetLogger("MicrosoftApi")
    Property AzureCloud As AzureCloudType 'Set four different cloud type
        Get
            Return _azureType
        End Get
        Set(value As AzureCloudType)
            ' Both fields are updated together, so later URL and token calls on this instance use
            ' the new cloud's hosts and credentials at once, including calls made by other code
            ' sharing the instance.
            _azureType = value
            _azureEndpoints = AzureCloudEndpoint.GetAzureCloudEndpoint(value)
        End Set
    End Property
    ReadOnly Property OfficeEndpoint As String
        Get
            Return _azureEndpoints.OfficeEndpoint
        End Get
    End Property
    ReadOnly Property OAuthEndpoint As String
        Get
            Return _azureEndpoints.OAuthEndpoint
        End Get
    End Property
    ReadOnly Property GraphEndpoint As String
        Get
            Return _azureEndpoints.GraphEndpoint
        End Get
    End Property
    ReadOnly Property ClientId As String
        Get
            Return _azureEndpoints.CloudAppClientId
        End Get
    End Property
    ReadOnly Property ClientSecret As String
        Get
            Return _azureEndpoints.CloudAppClientSecret
        End Get
    End Property
    ReadOnly Property UpdaterClientId As String
        Get
            Return _azureEndpoints.CloudUpdaterAppClientId
        End Get
    End Property
    ReadOnly Property UpdaterClientSecret As String
        Get
            Return _azureEndpoints.CloudUpdaterAppClientSecret
        End Get
    End Property

    ''' <summary>
    ''' The error body of the response, which is disposed here; the exception's message when
    ''' there is no response, as on a network error.
    ''' </summary>
    Private Shared Function ReadErrorResponse(wex As WebException) As String
        ' With no response, as on a name lookup failure or timeout, there is no body to read, so
        ' the exception text is used instead.
        If wex.Response Is Nothing Then Return wex.Message
        ' Disposing the response closes the connection. The body stream can only be read once, so
        ' later code should not try to read wex.Response again.
        Using errResp = wex.Response, reader = New StreamReader(errResp.GetResponseStream())
            Return reader.ReadToEnd()
        End Using
    End Function

    'Logout
    Public Function GetLogoutUrl(ByVal redirectUri As String) As String
        ' The redirect URI is URL-encoded because it travels as a query value inside the logout
        ' URL.
        Return String.Format("https://{0}/common/oauth2/logout?post_logout_redirect_uri={1}", OAuthEndpoint, HttpUtility.UrlEncode(redirectUri))
    End Function

    'Requesting authtoken
    Public Function GetAuthorizeUrl(ByVal redirectUri As String) As String
        ' Builds an authorization-code request for the main app. With response_mode form_post, the
        ' code arrives at redirectUri as a posted form field, and prompt=admin_consent asks for
        ' consent on behalf of the whole tenant.
        Dim reqParams As New Specialized.NameValueCollection
        reqParams.Add("client_id", ClientId)
        reqParams.Add("response_type", "code")
        reqParams.Add("response_mode", "form_post")
        reqParams.Add("resource", "00000002-0000-0000-c000-000000000000")
        reqParams.Add("redirect_uri", redirectUri)
        reqParams.Add("prompt", "admin_consent")

        Return String.Format("https://{0}/common/oauth2/authorize?{1}", OAuthEndpoint, reqParams.ToQueryString)
    End Function

    ''' <summary>
    ''' Exchanges the code posted back from GetAuthorizeUrl's redirect for the token response, which
    ''' is returned as raw JSON text without parsing. Under OAuth2, redirectUri must match the value
    ''' used in the authorize request.
    ''' </summary>
    Public Function RequestTokenJson(code As String, redirectUri As String) As String
        Using wc = New WebClient()
            Dim tokenEndpoint = String.Format("https://{0}/common/oauth2/token", OAuthEndpoint)

            Dim reqParams As New Specialized.NameValueCollection
            reqParams.Add("client_id", ClientId)
            reqParams.Add("client_secret", ClientSecret)
            reqParams.Add("grant_type", "authorization_code")
            reqParams.Add("redirect_uri", redirectUri)
            reqParams.Add("code", code)
            ' The body is sent as form fields, so the token endpoint needs the form-urlencoded
            ' content type to read it.
            wc.Headers.Add("content-type", "application/x-www-form-urlencoded")

            Try
                Dim responseText = wc.UploadString(tokenEndpoint, "POST", reqParams.ToQueryString)
                Return responseText
            Catch wex As WebException
                ' Reading the error body disposes the response before the WebException is passed
                ' on to the caller.
                ReadErrorResponse(wex)
                Throw wex
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Uses the refresh-token grant with the main app's credentials. Any failure is logged at debug
    ''' level with the endpoint and redirect URI, but not the token, and is then rethrown with its
    ''' stack intact.
    ''' </summary>
    Public Function RequestTokenRefreshJson(refresh_token As String, redirectUri As String) As String
        'urn:ietf:wg:oauth:2.0:oob
        Dim tokenEndpoint = String.Format("https://{0}/common/oauth2/token", OAuthEndpoint)
        ' tokenEndpoint is declared before the Try so the Catch block can include it in the log
        ' message.
        Try
            Using wc1 = New WebClient()

                Dim reqParams As New Specialized.NameValueCollection
                reqParams.Add("client_id", ClientId)
                reqParams.Add("client_secret", ClientSecret)
                reqParams.Add("grant_type", "refresh_token")
                reqParams.Add("redirect_uri", redirectUri)
                reqParams.Add("refresh_token", refresh_token)
                wc1.Headers.Add("content-type", "application/x-www-form-urlencoded")
                Dim responseText = wc1.UploadString(tokenEndpoint, "POST", reqParams.ToQueryString)
                Return responseText
            End Using
        Catch ex As Exception
            Log.Debug(ex, "Failed on RequestTokenRefreshJson to {0}. redirect uri:{1}", tokenEndpoint, redirectUri)
            Throw
        End Try
    End Function

    Public Function GetUpdaterAuthorizeUrl(ByVal redirectUri As String) As String
        Dim reqParams As New Specialized.NameValueCollection
        reqParams.Add("client_id", UpdaterClientId)
        reqParams.Add("response_type", "code")
        reqParams.Add("response_mode", "form_post")
        reqParams.Add("resource", String.Format("https://{0}", OfficeEndpoint))
        reqParams.Add("redirect_uri", redirectUri)
        reqParams.Add("prompt", "admin_consent")

        Return String.Format("https://{0}/common/oauth2/authorize?{1}", OAuthEndpoint, reqParams.ToQueryString)
    End Function

    ''' <summary>
    ''' Runs the updater code exchange through DoWithAttemts with its defaults of 5 attempts and
    ''' 5-second pauses. A failure that never clears blocks the caller for about 20 seconds before
    ''' the last exception surfaces.
    ''' </summary>
    Public Function RequestUpdaterTokenJson(code As String, redirectUri As String) As String
        Return DoWithAttemts(Of String)(
            Function()
                Using wc = New WebClient()
                    Dim tokenEndpoint = String.Format("https://{0}/common/oauth2/token", OAuthEndpoint)
                    Log.Debug("RequestUpdaterTokenJson: {0}.", tokenEndpoint)

                    Dim reqParams As New Specialized.NameValueCollection
                    reqParams.Add("client_id", UpdaterClientId)
                    reqParams.Add("client_secret", UpdaterClientSecret)
                    reqParams.Add("grant_type", "authorization_code")
                    reqParams.Add("redirect_uri", redirectUri)
                    reqParams.Add("code", code)
                    wc.Headers.Add("content-type", "application/x-www-form-urlencoded")

                    Try
                        Dim responseText = wc.UploadString(tokenEndpoint, "POST", reqParams.ToQueryString)
                        Return responseText
                    Catch wex As WebException
                        ' The error body is logged on every failed attempt, so the token
                        ' endpoint's reason appears in the log even when a later retry succeeds.
                        Dim resp As String = ReadErrorResponse(wex)
                        Log.Debug(String.Format("RequestUpdaterTokenJson Error WebException: {0}", resp))
                        Throw wex
                    Catch e As Exception
                        Throw e
                    End Try
                End Using
            End Function).ToString()
    End Function

    ''' <summary>
    ''' Refreshes the updater app's token with the same retry behaviour as RequestUpdaterTokenJson,
    ''' so each failing attempt is logged and retried.
    ''' </summary>
    Public Function RequestUpdaterTokenRefreshJson(refresh_token As String, redirectUri As String) As String
        Return DoWithAttemts(Of String)(
            Function()
                'urn:ietf:wg:oauth:2.0:oob
                Using wc1 = New WebClient()
                    Dim tokenEndpoint = String.Format("https://{0}/common/oauth2/token", OAuthEndpoint)

                    Dim reqParams As New Specialized.NameValueCollection
                    reqParams.Add("client_id", UpdaterClientId)
                    reqParams.Add("client_secret", UpdaterClientSecret)
                    reqParams.Add("grant_type", "refresh_token")
                    reqParams.Add("redirect_uri", redirectUri)
                    reqParams.Add("refresh_token", refresh_token)
                    wc1.Headers.Add("content-type", "application/x-www-form-urlencoded")
                    Try
                        Dim s = reqParams.ToQueryString

                        Dim responseText = wc1.UploadString(tokenEndpoint, "POST", s)
                        Return responseText
                    Catch wex As WebException
                        Dim resp As String = ReadErrorResponse(wex)
                        Log.Debug(String.Format("RequestUpdaterTokenRefreshJson Error WebException: {0}", resp))
                        Throw wex
                    Catch e As Exception
                        Throw e
                    End Try
                End Using
            End Function).ToString()
    End Function

    'Retrieving token / email functions
    Public Function RequestGroupsJson(token As String, Optional pageSize As Integer = 100) As String
        ' Returns every group across all pages. The first request uses the server's page size, and
        ' pageSize only affects the follow-up URLs that RequestNextLink builds.
        Using wc = New WebClient()
            Dim requestUrl = String.Format("https://{0}/myorganization/groups?api-version=1.6", GraphEndpoint)

            'NOTE - uses JSON not ATOM
            wc.Headers.Add("Authorization", "Bearer " & token)
            wc.Headers.Add("Content-Type", "application/json")

            Dim jsonResult = wc.DownloadString(requestUrl)
            Return RequestNextLink(jsonResult, wc, pageSize)
        End Using
    End Function
    Public Function RequestGroupsJson(groupname As String, token As String) As String
        Using wc = New WebClient()
            'urlEncode the groupname
            Dim safeGroupname = Uri.EscapeDataString(If(groupname, String.Empty).Replace("'", "''"))
            Dim requestUrl = String.Format("https://{0}/myorganization/groups?api-version=1.6&$filter=displayname eq '{1}'", GraphEndpoint, safeGroupname)

            'NOTE - uses JSON not ATOM
            wc.Headers.Add("Authorization", "Bearer " & token)
            wc.Headers.Add("Content-Type", "application/json")

            Dim jsonResult = wc.DownloadString(requestUrl)
            Return RequestNextLink(jsonResult, wc)
        End Using
    End Function

    ''' <summary>
    ''' Collects all users, using a page size of 100 for follow-up pages through the two-argument
    ''' RequestNextLink.
    ''' </summary>
    Public Function RequestUsersJson(token As String) As String
        'default is returning only top 100 users - handle the nextLink
        Using wc = New WebClient()
            Dim requestUrl = String.Format("https://{0}/myorganization/users?api-version=1.6", GraphEndpoint)

            'NOTE - uses JSON not ATOM
            wc.Headers.Add("Authorization", "Bearer " & token)
            wc.Headers.Add("Content-Type", "application/json")

            Dim jsonResult = wc.DownloadString(requestUrl)
            Return RequestNextLink(jsonResult, wc)
        End Using
    End Function

    Public Function RequestUsersJsonWithMemberOf(token As String) As String
        'default is returning only top 100 users - handle the nextLink
        Using wc = New WebClient()

            ' $expand=memberOf embeds each user's group memberships in the user objects, so
            ' memberships arrive without a separate request per user.
            Dim requestUrl = String.Format("https://{0}/myorganization/users?$expand=memberOf&api-version=1.6", GraphEndpoint)

            'NOTE - uses JSON not ATOM
            wc.Headers.Add("Authorization", "Bearer " & token)
            wc.Headers.Add("Content-Type", "application/json")

            Dim jsonResult = wc.DownloadString(requestUrl)
            Return RequestNextLink(jsonResult, wc)

        End Using

    End Function

    ''' <summary>
    ''' Returns a single user object exactly as received, with no paging because the response is not
    ''' a collection.
    ''' </summary>
    Public Function RequestUsersJsonWithMemberOf(token As String, upn As String) As String
        Using wc = New WebClient()

            Dim requestUrl = String.Format("https://{0}/myorganization/users/{1}?$expand=memberOf&api-version=1.6", GraphEndpoint, upn)

            'NOTE - uses JSON not ATOM
            wc.Headers.Add("Authorization", "Bearer " & token)
            wc.Headers.Add("Content-Type", "application/json")

            Dim jsonResult = wc.DownloadString(requestUrl)
            Return jsonResult

        End Using
    End Function

    Private Function RequestNextLink(ByVal jsonResult As String, webClient As WebClient) As String
        ' Uses 100 as the default page size for follow-up requests.
        Return (RequestNextLink(jsonResult, webClient, 100))
    End Function

    Private Function RequestNextLink(ByVal jsonResult As String, webClient As WebClient, ByVal pageSize As Integer) As String
        ' jsonResult must be a JSON object. Items from its "value" array are gathered into resObj,
        ' and a missing "value" is only logged, so any nextLink is still followed.
        Dim jsonResultObjects As JObject = JsonConvert.DeserializeObject(Of JObject)(jsonResult)
        Dim parsedResultValues As JToken = jsonResultObjects("value")
        Dim resObj As New List(Of Object)

        If parsedResultValues IsNot Nothing Then
            For Each user As JToken In parsedResultValues
                resObj.Add(user)
            Next
        Else
            Log.Info("No further values in json result: " & jsonResult)
        End If

        ' When the response has no odata.nextLink, the result is Nothing, the loop is skipped, and
        ' only the first page's items are returned.
        Dim nextLink = CStr(jsonResultObjects("odata.nextLink"))
        While nextLink IsNot Nothing
            Dim requestUrl As String

            If nextLink.Contains("https://") Then
                requestUrl = nextLink
                If Not requestUrl.Contains("api-version") Then
                    requestUrl = String.Format("{0}&$top={1}&api-version=1.6", requestUrl, pageSize)
                End If
            Else
                requestUrl = String.Format("https://{0}/myorganization/{1}&$top={2}&api-version=1.6", GraphEndpoint, nextLink, pageSize)
            End If

            ' The same WebClient is reused, so the caller's Authorization header goes along with
            ' every follow-up page.
            webClient.Headers.Add("Content-Type", "application/json")

            Dim nextResult = JsonConvert.DeserializeObject(webClient.DownloadString(requestUrl))
            For Each user As JToken In nextResult("value")
                resObj.Add(user)
            Next

            ' The loop ends when a page comes back without odata.nextLink.
            nextLink = nextResult("odata.nextLink")
        End While

        ' The wrapper has the same {"value":[...]} shape as a single Graph page, so callers parse
        ' the merged result the same way they would parse one page.
        Return JsonConvert.SerializeObject(New With {.value = resObj})
    End Function

    ''' <summary>
    ''' Fetches member links rather than full member objects. Any exception, such as a 403, yields
    ''' Nothing instead of a throw, so callers must check for Nothing.
    ''' </summary>
    Public Function RequestUsersByGroupsAsLinksJson(token As String, groupId As String, Optional pageSize As Integer = 100) As String
        Try
            Using wc = New WebClient()

                ' Bypassing the local request cache ensures membership changes are seen on the
                ' next call.
                wc.CachePolicy = New Cache.RequestCachePolicy(Cache.RequestCacheLevel.NoCacheNoStore)

                Dim requestUrl = String.Format("https://{0}/myorganization/groups/{1}/$links/members?$top={2}&api-version=1.6", GraphEndpoint, groupId, pageSize)

                'NOTE - uses JSON not ATOM
                wc.Headers.Add("Authorization", "Bearer " & token)
                wc.Headers.Add("Content-Type", "application/json")

                Dim jsonResult = wc.DownloadString(requestUrl)
                Return RequestNextLink(jsonResult, wc, pageSize)

            End Using
        Catch ex As Exception
            Return Nothing  'let's the users cause the 403 errors be handled on the client
        End Try
    End Function

    ''' <summary>
    ''' Returns full member objects across pages with the same cache bypass, but unlike the links
    ''' variant, its errors propagate to the caller.
    ''' </summary>
    Public Function RequestUsersByGroupsJson(token As String, groupId As String, Optional pageSize As Integer = 100) As String
        Using wc = New WebClient()

            wc.CachePolicy = New Cache.RequestCachePolicy(Cache.RequestCacheLevel.NoCacheNoStore)

            Dim requestUrl = String.Format("https://{0}/myorganization/groups/{1}/members?$top={2}&api-version=1.6", GraphEndpoint, groupId, pageSize)

            'NOTE - uses JSON not ATOM
            wc.Headers.Add("Authorization", "Bearer " & token)
            wc.Headers.Add("Content-Type", "application/json")

            Dim jsonResult = wc.DownloadString(requestUrl)
            Return RequestNextLink(jsonResult, wc, pageSize)

        End Using
    End Function

    ''' <summary>
    ''' Lists the groups and other directory objects the user belongs to, across all pages.
    ''' </summary>
    Public Function RequestUserGroupsJson(token As String, userId As String, Optional pageSize As Integer = 100) As String
        Using wc = New WebClient()

            Dim requestUrl = String.Format("https://{0}/myorganization/users/{1}/memberOf?$top={2}&api-version=1.6", GraphEndpoint, userId, pageSize)

            'NOTE - uses JSON not ATOM
            wc.Headers.Add("Authorization", "Bearer " & token)
            wc.Headers.Add("Content-Type", "application/json")

            Dim jsonResult = wc.DownloadString(requestUrl)
            Return RequestNextLink(jsonResult, wc, pageSize)
        End Using

    End Function

    ''' <summary>
    ''' Lists the groups this group belongs to, following pages with a page size of 100.
    ''' </summary>
    Public Function RequestGroupMemberOfJson(token As String, groupId As String) As String
        Using wc = New WebClient()
            Dim requestUrl = String.Format("https://{0}/myorganization/groups/{1}/memberOf?api-version=1.6", GraphEndpoint, groupId)

            'NOTE - uses JSON not ATOM
            wc.Headers.Add("Authorization", "Bearer " & token)
            wc.Headers.Add("Content-Type", "application/json")

            Dim jsonResult = wc.DownloadString(requestUrl)
            Return RequestNextLink(jsonResult, wc)
        End Using

    End Function

    ''' <summary>
    ''' Fetches one user. When aAppendMemberOf is set, it also calls RequestUserGroupsJson, which is
    ''' a further paged request with its own WebClient, and puts the groups into the user object's
    ''' memberOf.
    ''' </summary>
    Public Function RequestUserJson(token As String, userId As String, aAppendMemberOf As Boolean) As String
        Using wc = New WebClient()
            Dim requestUrl = String.Format("https://{0}/myorganization/users/{1}?api-version=1.6", GraphEndpoint, userId)

            'NOTE - uses JSON not ATOM
            wc.Headers.Add("Authorization", "Bearer " & token)
            wc.Headers.Add("Content-Type", "application/json")

            Dim jsonResult = wc.DownloadString(requestUrl)

            If aAppendMemberOf Then
                Dim userGrJson As String = RequestUserGroupsJson(token, userId)
                Dim cast As JObject = JsonConvert.DeserializeObject(Of JObject)(jsonResult)

                If Not String.IsNullOrEmpty(userGrJson) Then

                    ' Values("displayName") takes each entry's displayName, so
                    ' [{displayName:"A"},{displayName:"B"}] becomes ["A","B"]. The string is
                    ' parsed back into a JToken before it replaces memberOf.
                    Dim userGrJArr As String = JsonConvert.SerializeObject(JsonConvert.DeserializeObject(Of JObject)(userGrJson)("value").Values("displayName"))
                    cast("memberOf") = JToken.Parse(userGrJArr)

                    ' Only this branch re-serialises the user, with indentation, and otherwise the
                    ' raw response text is returned.
                    jsonResult = JsonConvert.SerializeObject(cast, Formatting.Indented)
                Else
                    cast("memberOf") = New JArray()
                    Log.Error("No values received for memberOf check for user: " & userId)
                End If

            End If

            Return jsonResult
        End Using


    End Function

    ''' <summary>
    ''' The /me path has no myorganization segment and returns the user the token was issued for.
    ''' </summary>
    Public Function RequestMeJson(token As String) As String
        Using wc = New WebClient()
            Dim requestUrl = String.Format("https://{0}/me?api-version=1.6", GraphEndpoint)

            'NOTE - uses JSON not ATOM
            wc.Headers.Add("Authorization", "Bearer " & token)
            wc.Headers.Add("Content-Type", "application/json")

            Dim jsonResult = wc.DownloadString(requestUrl)
            Return jsonResult

        End Using
    End Function

    ''' <summary>
    ''' Calls codeToRun until it returns. Each exception uses up one attempt, and when none remain
    ''' the last exception is rethrown with its stack. The defaults give 5 calls with 4 blocking
    ''' sleeps of 5 seconds, and an attempts value of 0 or less still runs once.
    ''' </summary>
    Private Function DoWithAttemts(Of T)(codeToRun As Func(Of T), Optional attempts As Integer = 5, Optional pauseBetweenSec As Integer = 5) As T
        Do
            Try
                Return codeToRun.Invoke()
            Catch e As Exception
                attempts -= 1
                If attempts <= 0 Then
                    Throw
                End If
                System.Threading.Thread.Sleep(TimeSpan.FromSeconds(pauseBetweenSec))
            End Try
        Loop
    End Function

    Public Function RequestDomainsJson(token As String) As String
        Using wc = New WebClient()

            ' Returns the tenant's domains as a single raw response, without going through
            ' RequestNextLink.
            Dim requestUrl = String.Format("https://{0}/myorganization/domains?api-version=1.6", GraphEndpoint)

            wc.Headers.Add("Authorization", "Bearer " & token)
            wc.Headers.Add("Content-Type", "application/json")

            Dim jsonResult = wc.DownloadString(requestUrl)
            Return jsonResult

        End Using
    End Function

    'https://msdn.microsoft.com/en-us/library/azure/ad/graph/api/entity-and-complex-type-reference#userthumbnailphoto
    Public Function RequestUserThumbnailPhoto(token As String, userId As String) As Tuple(Of String, Byte())
        ' Downloads the photo as raw bytes and pairs them with the response's Content-Type, so the
        ' caller knows the image format.
        Using wc = New WebClient()
            Dim requestUrl = String.Format("https://{0}/myorganization/users/{1}/thumbnailPhoto?api-version=1.6", GraphEndpoint, userId)

            wc.Headers.Add("Authorization", "Bearer " & token)
            Dim result = wc.DownloadData(requestUrl)
            ' Response headers are read after the download and inside the Using block, while the
            ' WebClient still holds them.
            Return New Tuple(Of String, Byte())(wc.ResponseHeaders("Content-Type"), result)

        End Using
    End Function

End Class
