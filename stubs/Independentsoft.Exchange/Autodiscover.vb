' Stand-in for the commercial EWS client library and the Exchange server behind it, written from
' this project's callers: Autodiscover, answered from the store's directory. The EWS URL handed
' out is that of the host the Autodiscover URL names (https://host/EWS/Exchange.asmx).
Imports System.Net

Namespace Independentsoft.Exchange.Autodiscover

    Public Enum UserSettingName
        ExternalEwsUrl
        InternalEwsUrl
        UserDisplayName
    End Enum

    Public Enum ErrorCode
        NoError = 0
        RedirectAddress
        RedirectUrl
        InvalidUser
        InvalidRequest
        InvalidSetting
        SettingIsNotAvailable
        ServerBusy
        InvalidDomain
        NotFederated
        InternalServerError
    End Enum

    Public Class AutodiscoverException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class User
        Public Property DisplayName As String
        Public Property LegacyDN As String
        Public Property DeploymentId As String
    End Class

    Public Class ExchangeProtocol
        Public Property Server As String
        Public Property ServerDN As String
        Public Property ServerVersion As String
        Public Property ActiveDirectory As String
        Public Property AuthenticationPackage As String
        Public Property MailboxDatabaseLegacyDN As String
        Public Property AvailabilityServiceUrl As String
        Public Property ExchangeWebServiceUrl As String
        Public Property OfflineAddressBookUrl As String
        Public Property OutOfOfficeUrl As String
        Public Property UnifiedMessagingServiceUrl As String
    End Class

    Public Class OutlookWebAccessUrl
        Public Property Url As String
        Public Property AuthenticationMethods As IList(Of String) = New List(Of String)
    End Class

    Public Class WebAccess
        Public Property OutlookWebAccessUrls As IList(Of OutlookWebAccessUrl) = New List(Of OutlookWebAccessUrl)
    End Class

    Public Class WebProtocol
        Public Property InternalAccess As WebAccess
        Public Property ExternalAccess As WebAccess
    End Class

    Public Class Account
        Public Property Action As String = "settings"
        Public Property RedirectEmailAddress As String
        Public Property RedirectUrl As String
        Public Property ExchangeProtocol As ExchangeProtocol
        Public Property WebProtocol As WebProtocol
    End Class

    Public Class OutlookProvider
        Public Property User As User
        Public Property Account As Account
    End Class

    Public Class UserSetting
        Public Property Name As UserSettingName
        Public Property Value As String
    End Class

    Public Class UserSettingCollection
        Inherits List(Of UserSetting)

        ''' <summary>The setting with this name, or Nothing.</summary>
        Default Public Overloads ReadOnly Property Item(name As UserSettingName) As UserSetting
            Get
                For Each s In Me
                    If s.Name = name Then Return s
                Next
                Return Nothing
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return String.Join("; ", Me.Select(Function(s) s.Name.ToString() & "=" & s.Value))
        End Function
    End Class

    Public Class UserResponse
        Public Property ErrorCode As ErrorCode
        Public Property ErrorMessage As String
        Public Property RedirectTarget As String
        Public Property UserSettings As UserSettingCollection = New UserSettingCollection
    End Class

    Public Class GetUserSettingsResponse
        Public Property UserResponses As IList(Of UserResponse) = New List(Of UserResponse)
    End Class

    Public Class AutodiscoverService

        Private ReadOnly _url As String
        Private ReadOnly _credentials As ICredentials

        ''' <summary>
        ''' AllowAutoRedirect and RequestServerVersion are never read in this stub, so no redirect
        ''' is followed and no version is sent. The library's service sends a requested server
        ''' version and can follow Autodiscover redirects.
        ''' </summary>
        Public Property AllowAutoRedirect As Boolean = True
        Public Property RequestServerVersion As RequestServerVersion = RequestServerVersion.Exchange2016

        Public Sub New(url As String, credentials As ICredentials)
            _url = url
            _credentials = credentials
        End Sub

        ''' <summary>
        ''' A real Exchange server reports the EWS URL configured for it. Here the URL is built from
        ''' the Autodiscover URL, and if that URL cannot be parsed, the error is swallowed and the
        ''' scheme https with host localhost is used.
        ''' </summary>
        Private Function EwsUrl() As String
            Dim host As String = "localhost"
            Dim scheme As String = "https"
            Try
                Dim u As New Uri(_url)
                host = u.Authority
                scheme = u.Scheme
            Catch ex As Exception
            End Try
            Return scheme & "://" & host & "/EWS/Exchange.asmx"
        End Function

        ''' <summary>The directory user of the address; a wrong password of a known logon is refused.</summary>
        Private Function Lookup(address As String) As DirectoryUser
            SyncLock ExchangeStore.Gate
                Dim users As List(Of DirectoryUser) = ExchangeStore.LoadDirectory()
                Dim nc As NetworkCredential = TryCast(_credentials, NetworkCredential)
                If nc IsNot Nothing AndAlso Not String.IsNullOrEmpty(nc.UserName) Then
                    Dim logon As DirectoryUser = ExchangeStore.FindUserByLogon(users, nc.UserName)
                    If logon Is Nothing OrElse logon.Password <> If(nc.Password, "") Then
                        Throw New AutodiscoverException("The remote server returned an error: (401) Unauthorized. Access denied.")
                    End If
                End If
                Return ExchangeStore.FindUserByMail(users, address)
            End SyncLock
        End Function

        Public Function AutodiscoverOutlookProvider(emailAddress As String) As OutlookProvider
            Dim u As DirectoryUser = Lookup(emailAddress)
            If u Is Nothing Then Throw New AutodiscoverException("The e-mail address cannot be found: " & emailAddress)
            Dim ews As String = EwsUrl()
            Dim owa As String = ews.Replace("/EWS/Exchange.asmx", "/owa/")
            Dim access As New WebAccess
            access.OutlookWebAccessUrls.Add(New OutlookWebAccessUrl With {.Url = owa, .AuthenticationMethods = New List(Of String) From {"Basic"}})
            ' Apart from the URLs, the display name and the alias in LegacyDN, every value here is
            ' fixed in this stub: server version 15.1, an empty deployment GUID and Basic
            ' authentication only. Exchange reports its own values.
            Return New OutlookProvider With {
                .User = New User With {.DisplayName = u.DisplayName, .LegacyDN = "/o=galnetix/ou=Exchange/cn=Recipients/cn=" & u.Alias_, .DeploymentId = Guid.Empty.ToString()},
                .Account = New Account With {
                    .Action = "settings",
                    .ExchangeProtocol = New ExchangeProtocol With {
                        .Server = New Uri(ews).Host,
                        .ServerVersion = "15.1",
                        .AuthenticationPackage = "Basic",
                        .ExchangeWebServiceUrl = ews,
                        .AvailabilityServiceUrl = ews,
                        .OutOfOfficeUrl = ews
                    },
                    .WebProtocol = New WebProtocol With {.InternalAccess = access, .ExternalAccess = access}
                }
            }
        End Function

        Public Function GetUserSettings(emailAddress As String, settings As List(Of UserSettingName)) As GetUserSettingsResponse
            Dim u As DirectoryUser = Lookup(emailAddress)
            Dim response As New GetUserSettingsResponse
            Dim ur As New UserResponse
            If u Is Nothing Then
                ur.ErrorCode = ErrorCode.InvalidUser
                ur.ErrorMessage = "Invalid user: " & emailAddress
            Else
                For Each s In settings
                    Select Case s
                        Case UserSettingName.ExternalEwsUrl, UserSettingName.InternalEwsUrl
                            ur.UserSettings.Add(New UserSetting With {.Name = s, .Value = EwsUrl()})
                        Case UserSettingName.UserDisplayName
                            ur.UserSettings.Add(New UserSetting With {.Name = s, .Value = u.DisplayName})
                    End Select
                Next
            End If
            response.UserResponses.Add(ur)
            Return response
        End Function

    End Class

End Namespace
