Imports galnetix.Data.Models

''' <summary>
''' Maps an AzureCloudType value to the host names and the two client ID and secret pairs used for
''' that cloud, through one shared factory that returns a fresh object holding only public fields,
''' which callers read directly.
''' </summary>
Public Class AzureCloudEndpoint
    ''' <summary>
    ''' The three endpoint fields hold bare host names, with no scheme or path, so callers must add
    ''' those themselves.
    ''' </summary>
    Public OfficeEndpoint As String
    Public OAuthEndpoint As String
    Public GraphEndpoint As String
    ''' <summary>
    ''' Two ID and secret pairs follow, one for the cloud app and one for the updater app, each set
    ''' per cloud alongside the hosts.
    ''' </summary>
    Public CloudAppClientId As String
    Public CloudAppClientSecret As String
    Public CloudUpdaterAppClientId As String
    Public CloudUpdaterAppClientSecret As String

    ''' <summary>
    ''' Every call builds a new instance, so changing its public fields affects only that copy.
    ''' Any value not listed, AzureCloud included, falls through to the commercial set.
    ''' </summary>
    Public Shared Function GetAzureCloudEndpoint(cloudType As AzureCloudType) As AzureCloudEndpoint
        ' Only the enum value picks the set; no other input or state affects which fields are
        ' returned.
        Select Case cloudType
            ' German cloud uses .de hosts for all three endpoints.
            Case AzureCloudType.AzureGermanCloud
                Return New AzureCloudEndpoint With {
                .OfficeEndpoint = "outlook.office.de",
                .OAuthEndpoint = "login.microsoftonline.de",
                .GraphEndpoint = "graph.cloudapi.de",
                .CloudAppClientId = "<GERMAN_CLOUD_APP_CLIENT_ID>",
                .CloudAppClientSecret = "<GERMAN_CLOUD_APP_CLIENT_SECRET>",
                .CloudUpdaterAppClientId = "<GERMAN_CLOUD_UPDATER_APP_CLIENT_ID>",
                .CloudUpdaterAppClientSecret = "<GERMAN_CLOUD_UPDATER_APP_CLIENT_SECRET>"
            }
            ' China pairs chinacloudapi.cn for sign-in and graph with an outlook.cn host for
            ' Office.
            Case AzureCloudType.AzureChinaCloud
                Return New AzureCloudEndpoint With {
                .OfficeEndpoint = "partner.outlook.cn",
                .OAuthEndpoint = "login.chinacloudapi.cn",
                .GraphEndpoint = "graph.chinacloudapi.cn",
                .CloudAppClientId = "",
                .CloudAppClientSecret = "",
                .CloudUpdaterAppClientId = "",
                .CloudUpdaterAppClientSecret = ""
            }
            ' US Government shares the graph.windows.net host with the commercial cloud but
            ' uses its own sign-in and Office hosts.
            Case AzureCloudType.AzureUSGovernment
                Return New AzureCloudEndpoint With {
                .OfficeEndpoint = "outlook.office365.us",
                .OAuthEndpoint = "login-us.microsoftonline.com",
                .GraphEndpoint = "graph.windows.net",
                .CloudAppClientId = "",
                .CloudAppClientSecret = "",
                .CloudUpdaterAppClientId = "",
                .CloudUpdaterAppClientSecret = ""
            }
            ' An integer cast to the enum that matches no named member also lands here, so it gets
            ' the commercial hosts and credentials instead of an error.
            Case Else
                Return New AzureCloudEndpoint With {
                .OfficeEndpoint = "outlook.office365.com",
                .OAuthEndpoint = "login.microsoftonline.com",
                .GraphEndpoint = "graph.windows.net",
                .CloudAppClientId = "<CLOUD_APP_CLIENT_ID>",
                .CloudAppClientSecret = "<CLOUD_APP_CLIENT_SECRET>",
                .CloudUpdaterAppClientId = "<CLOUD_UPDATER_APP_CLIENT_ID>",
                .CloudUpdaterAppClientSecret = "<CLOUD_UPDATER_APP_CLIENT_SECRET>"
            }
        End Select
    End Function
End Class
