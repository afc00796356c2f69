' Manages per-customer OAuth token files: token.json for the main connection and
' token_updater.json for the updater, both in the customer's directory. GetToken and
' GetUpdaterToken read the stored JSON, return it unchanged while it is more than five minutes
' from expiry, and otherwise exchange its refresh_token through MicrosoftApi for a new token. They
' then save the new token and return it. On any failure both return Nothing instead of throwing.
' The class also builds the redirect URIs used in those exchanges and can mail notices to a
' customer's users with a fixed signature appended.
Imports System.IO
Imports System.Net.Http
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports NLog

Namespace Services
Public Class MicrosoftApiService

    ''' <summary>
    ''' Page paths appended to SiteURI by AuthorizeRedirectUri and AuthorizeUpdaterRedirectUri. The
    ''' refresh requests must pass the matching URI.
    ''' </summary>
    Private Shared _authorize_redirect_page As String = "account/microsoft.aspx"
    Private Shared _authorize_updater_redirect_page As String = "account/microsoft_updater.aspx"
    Private Shared Log As Logger = LogManager.GetLogger("MicrosoftApiService")
    ''' <summary>
    ''' Shared lock object held by GetToken, so token reads and refreshes run one at a time across
    ''' all customers in the process.
    ''' </summary>
    Public Shared obj As New Object
    Private Shared SiteURI As String = "https://portal.example"

    Public Shared Function GetMicrosoftApi(customer As Data.Models.Customer) As MicrosoftApi
        ' A customer without a stored cloud type falls back to AzureCloudType.AzureCloud.
        Return New MicrosoftApi() With {
            .AzureCloud = customer.AzureCloud.GetValueOrDefault(Data.Models.AzureCloudType.AzureCloud)
        }
    End Function

    Public Shared Function GetToken(customer As Data.Models.Customer) As JObject
        Return GetToken(customer, False)
    End Function

    '''<summary>
    ''' Returns token refreshed and saved.
    ''' </summary>
    ''' <param name="customer">Customer</param>
    Public Shared Function GetToken(customer As Data.Models.Customer, forceUpdate As Boolean) As JObject
        'only one customer in time
        SyncLock obj
            ' Because the lock is process-wide, a slow refresh for one customer delays GetToken
            ' calls for every other customer.
            Log.Debug("Updating token for customer:{0}", customer.Id)
            Try
                Dim tokenObject As JObject = Nothing

                ' Open token.JSON file of customer Profile
                Dim strTokenJson As String = OpenToken(customer)
                ' OpenToken returns an empty string when the file is absent or unreadable, so
                ' deserialization is skipped and tokenObject stays Nothing.
                If Not String.IsNullOrEmpty(strTokenJson) Then
                    tokenObject = JsonConvert.DeserializeObject(Of JObject)(strTokenJson)
                End If

                If tokenObject Is Nothing Then
                    ' A missing token is only logged as an error when the customer has a
                    ' connectors register date. Otherwise no token is the expected state.
                    If customer.ConnectorsRegisterDate.HasValue Then
                        Log.Error("Token did not exist", customer.LogDetails)
                    End If
                    Return Nothing
                ElseIf Not forceUpdate AndAlso TokenIsStillValid(tokenObject) Then
                    Log.Debug("Updating token for customer still valid:{0}", customer.Id)
                    Return tokenObject
                Else
                    'refresh token in file
                    'https://developer.microsoft.com/en-us/graph/docs/concepts/auth_v2_overview
                    Dim tokenJson As String = GetMicrosoftApi(customer).RequestTokenRefreshJson(tokenObject.Value(Of String)("refresh_token"), AuthorizeRedirectUri)
                    Dim tokenObject2 As JObject = JsonConvert.DeserializeObject(Of JObject)(tokenJson)
                    ' The raw response is saved, so the next call reads the new refresh_token and
                    ' expires_on. If the request or save throws, the catch below logs it and
                    ' Nothing is returned.
                    SaveToken(tokenJson, customer)
                    Log.Debug("Updating token for customer saved:{0}", customer.Id)
                    Return tokenObject2
                End If
            Catch ex As Exception
                Log.Error(ex, "Failed to update token. Customer:{0}", customer.LogDetails)
            End Try
            Return Nothing
        End SyncLock
    End Function
    Public Shared Function GetUpdaterToken(customer As Data.Models.Customer) As JObject
        Return GetUpdaterToken(customer, False)
    End Function


    ''' <summary>
    ''' Same flow as GetToken, but without the shared lock, with the updater file and updater
    ''' redirect URI, and without logging a missing token.
    ''' </summary>
    Public Shared Function GetUpdaterToken(customer As Data.Models.Customer, forceUpdate As Boolean) As JObject
        Log.Debug("Updating updater token for customer:{0}", customer.Id)
        Try
            Dim tokenJson As String = OpenUpdaterToken(customer)
            Log.Debug("Updating 1")
            Dim tokenObject As JObject = JsonConvert.DeserializeObject(Of JObject)(tokenJson)
            Log.Debug("Updating 2")

            ' A missing or empty file leads here when deserialization yields Nothing. Any other
            ' parse failure is caught below.
            If tokenObject Is Nothing Then
                Return Nothing
            End If
            Log.Debug("Updating 3")
            If Not forceUpdate AndAlso TokenIsStillValid(tokenObject) Then
                Log.Debug("Updating 4a")
                Return tokenObject
            Else
                Log.Debug("Updating 4b")
                ' The stored refresh_token is sent with the updater redirect URI. The new JSON is
                ' then written back by SaveUpdaterToken.
                Dim tokenJson2 As String = GetMicrosoftApi(customer).RequestUpdaterTokenRefreshJson(tokenObject.Value(Of String)("refresh_token"), AuthorizeUpdaterRedirectUri)
                Log.Debug("Updating 4c")
                Dim tokenObject2 As JObject = JsonConvert.DeserializeObject(Of JObject)(tokenJson2)
                Log.Debug("Updating 4d")
                SaveUpdaterToken(tokenJson2, customer)
                Return tokenObject2
            End If
        Catch ex As Exception
            Log.Error(ex, "Failed to update updater token. Customer:{0}", customer.LogDetails)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Both file names sit in the same customer directory from PathHelper, so each customer has at
    ''' most one main token and one updater token.
    ''' </summary>
    Public Shared Function GetTokenFileName(customer As Data.Models.Customer) As String
        Return Path.Combine(PathHelper.GetCustomerPath(customer.Id), "token.json")
    End Function
    Public Shared Function GetUpdaterTokenFileName(customer As Data.Models.Customer) As String
        Return Path.Combine(PathHelper.GetCustomerPath(customer.Id), "token_updater.json")
    End Function

    ''' <summary>
    ''' Treats timestamp as seconds after the Unix epoch. Example: 86400 gives 2 January 1970 at
    ''' 00:00.
    ''' </summary>
    Public Shared Function GetDateTimeFromTimestamp(timestamp As Double) As DateTime
        Dim d As New DateTime(1970, 1, 1, 0, 0, 0, 0)
        Return d.AddSeconds(timestamp)
    End Function

    ''' <summary>
    ''' Returns False for a null token, a missing expires_on or a non-numeric expires_on, because
    ''' any exception is caught. Callers then refresh.
    ''' </summary>
    Public Shared Function TokenIsStillValid(TokenObject As JObject) As Boolean
        Try
            If TokenObject IsNot Nothing AndAlso TokenObject("expires_on") IsNot Nothing Then
                Dim expirationDate As DateTime = GetDateTimeFromTimestamp(CDbl(TokenObject("expires_on")))
                Dim currentDate As DateTime = Now
                currentDate = currentDate.ToUniversalTime()
                ' The current time in UTC must be more than five minutes before expiry. Example: a
                ' token expiring four minutes from now already counts as expired, so it is
                ' refreshed ahead of time.
                If currentDate.AddMinutes(5) < expirationDate Then
                    Return True
                End If
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function


    Private Shared Sub SaveToken(tokenJson As String, customer As Data.Models.Customer)
        ' Creates the customer directory first so FileUtils.CreateText has a folder to write into.
        System.IO.Directory.CreateDirectory(PathHelper.GetCustomerPath(customer.Id))
        Using sw As StreamWriter = FileUtils.CreateText(GetTokenFileName(customer))
            ' Parsing and re-serializing stores the token as indented JSON. Invalid JSON throws
            ' here, before anything is written.
            Dim o As JObject = JsonConvert.DeserializeObject(Of JObject)(tokenJson)
            sw.Write(JsonConvert.SerializeObject(o, Formatting.Indented))
            Log.Debug("Token saved to {0}", GetTokenFileName(customer))
        End Using
    End Sub
    Private Shared Sub SaveUpdaterToken(tokenJson As String, customer As Data.Models.Customer)
        System.IO.Directory.CreateDirectory(PathHelper.GetCustomerPath(customer.Id))
        Using sw As StreamWriter = FileUtils.CreateText(GetUpdaterTokenFileName(customer))
            ' Uses the untyped DeserializeObject, so any valid JSON value is accepted and
            ' re-indented, not only an object.
            Dim o = JsonConvert.DeserializeObject(tokenJson)
            sw.Write(JsonConvert.SerializeObject(o, Formatting.Indented))
            Log.Debug("Token saved to {0}", GetUpdaterTokenFileName(customer))
        End Using
    End Sub


    Public Shared Function OpenToken(customer As Data.Models.Customer) As String
        Try
            Dim tokenFileName As String = GetTokenFileName(customer)
            If System.IO.File.Exists(tokenFileName) Then
                ' The main token is read through GlobalFileCache, while OpenUpdaterToken reads its
                ' file directly each time.
                Return GlobalFileCache.ReadCached(tokenFileName)
            End If
        Catch ex As Exception
            Log.Error(ex, "Failed to open token. Customer:{0}", customer.LogDetails)
        End Try
        ' The empty string signals both a missing file and a read error.
        Return ""
    End Function

    Public Shared Function OpenUpdaterToken(customer As Data.Models.Customer) As String
        Try
            If System.IO.File.Exists(GetUpdaterTokenFileName(customer)) Then
                Using sr As StreamReader = FileUtils.OpenText(GetUpdaterTokenFileName(customer))
                    Return sr.ReadToEnd()
                End Using
            End If
        Catch ex As Exception
            Log.Error(ex, "Failed to open updater token. Customer:{0}", customer.LogDetails)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' The site URI and the page path are joined with a single slash.
    ''' </summary>
    Public Shared ReadOnly Property AuthorizeRedirectUri() As String
        Get
            Return String.Format("{0}/{1}", SiteURI, _authorize_redirect_page)
        End Get
    End Property
    Public Shared ReadOnly Property AuthorizeUpdaterRedirectUri() As String
        Get
            Return String.Format("{0}/{1}", SiteURI, _authorize_updater_redirect_page)
        End Get
    End Property

    Private Shared Sub InformCustomerGroupNotExist(customer As Data.Models.Customer)
        Dim subjectDE As String = "Group '{0}' not exist / Gruppe '{0}' nicht vorhanden"
        Dim subject As String = String.Format(subjectDE, customer.ConnectorsGroupName)

        Dim bodyEN As String = "Group '{0}' not exist. Connectors was registered for this group only."
        Dim bodyDE As String = "Die Gruppe '{0}' existiert nicht. Die Konnektoren sind für diese Gruppe registriert."
        ' The English and German bodies are joined without a separator, and both receive the group
        ' name through the shared {0}.
        Dim body As String = String.Format(bodyEN & bodyDE, customer.ConnectorsGroupName)

        Dim addresses As String() = customer.Users.Select(Function(m) m.Email).ToArray
        ' Runs the send on a background task and ignores its result, so the caller returns before
        ' the mail is sent and never sees a failure.
        Task.Run(Sub() SendErrorInfo(addresses, subject, body, False))
    End Sub

    Private Shared Sub InformCustomerUserListEmpty(customer As Data.Models.Customer)
        Dim subject As String = "User list empty / Benutzerliste is leer"
        Dim bodyEN As String = "User list for proccess email disclaimers is empty. "
        Dim bodyDE As String = "Benutzerliste zum verarbeiten von E-Mails ist leer."
        Dim body As String = bodyEN & bodyDE
        ' The addresses of all users linked to the customer become recipients of one shared
        ' message.
        Dim addresses As String() = customer.Users.Select(Function(m) m.Email).ToArray
        Task.Run(Sub() SendErrorInfo(addresses, subject, body, False))
    End Sub

    Private Shared Function SendErrorInfo(addresses() As String, subject As String, body As String, isBodyHtml As Boolean) As Boolean
        Dim success As Boolean = False
        ' With no recipients, nothing is sent and False is returned.
        If addresses Is Nothing OrElse addresses.Count = 0 Then Return success
        Try
            Using mail As New System.Net.Mail.MailMessage
            ' All addresses go into the To field of a single message, so every recipient sees the
            ' others.
            For Each address In addresses
                mail.To.Add(address)
            Next
            mail.IsBodyHtml = isBodyHtml
            mail.Subject = subject
            ' The signature is appended here, so the callers pass only the message text.
            mail.Body = AppendCiSignature(body)
            mail.Priority = System.Net.Mail.MailPriority.High
            Using smtp As New System.Net.Mail.SmtpClient
                smtp.Send(mail)
            End Using
            Return True
            End Using
        Catch ex As Exception
            ' Exceptions are logged and turned into False, which matches the empty-recipient
            ' result.
            Log.Error(ex)
        End Try
        Return success
    End Function

    Private Shared Function AppendCiSignature(body As String) As String
        ' Three line breaks and a dashed rule separate the message from the fixed footer lines
        ' below it.
        Dim space As String = vbCrLf & vbCrLf & vbCrLf & "-------------------" & vbCrLf
        Dim signature As String = "Example Company GmbH | Sample Street 1 | 12345 Sampletown, Germany" & vbCrLf
        signature &= "Mail: info@company.example  | Web: http://www.company.example" & vbCrLf
        signature &= "Tel.: +00 0000 000-000 | Fax: +00 0000 000000" & vbCrLf
        signature &= "+++ HRB-0000 | District Court Sampletown | CEO: John Doe +++" & vbCrLf
        body = body & space & signature
        Return body
    End Function
End Class
End Namespace
