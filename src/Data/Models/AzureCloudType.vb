Imports System.ComponentModel.DataAnnotations

Namespace Data.Models
''' <summary>
''' Specifies the type of Azure cloud used
''' </summary>
Public Enum AzureCloudType
    ''' <summary>
    ''' Values are explicit, so inserting a member leaves existing numbers unchanged.
    ''' </summary>
    <Display(Name:="AzureCloud")>
    AzureCloud = 0
    <Display(Name:="AzureGermanCloud")>
    AzureGermanCloud = 1
    <Display(Name:="AzureChinaCloud")>
    AzureChinaCloud = 2
    <Display(Name:="AzureUSGoverment")>
    AzureUSGovernment = 3
End Enum

End Namespace
