Imports System.IO

''' <summary>
''' Files and folders of the customers store (appSetting CustomersFolder, see
''' UserPropService.CustomersPath): the customers table and each customer's folder with its
''' Graph users/groups cache files.
''' </summary>
Public NotInheritable Class PathHelper

    Private Sub New()
    End Sub

    ''' <summary>The customers table (JSON list of Data.Models.Customer).</summary>
    Public Shared ReadOnly Property CustomersFile As String
        Get
            Return Path.Combine(UserPropService.CustomersPath, "customers.json")
        End Get
    End Property

    ''' <summary>The folder of the customer with this number (e.g. 1234 for "C1234").</summary>
    Public Shared Function GetCustomerPath(ByVal customerId As Integer) As String
        Return GetOOFCustomerPath("C" & customerId.ToString)
    End Function

    ''' <summary>The folder of the customer with this ID ("C1234").</summary>
    Public Shared Function GetOOFCustomerPath(ByVal customerFolderID As String) As String
        Return UserPropService.GetOOFCustomerPath(customerFolderID)
    End Function

    ''' <summary>The Graph users cache file of the customer with this ID ("C1234").</summary>
    Public Shared Function GetUsersCacheFileName(ByVal customerID As String) As String
        Return Path.Combine(GetOOFCustomerPath(customerID), "ad_users_msgraph.json")
    End Function

    ''' <summary>The Graph groups cache file of the customer with this ID ("C1234").</summary>
    Public Shared Function GetGroupsCacheFileName(ByVal customerID As String) As String
        Return Path.Combine(GetOOFCustomerPath(customerID), "ad_groups_msgraph.json")
    End Function

    ''' <summary>The file listing the extension attributes selected for the customer, one a line.</summary>
    Public Shared Function CustomerExtensionsSelectedFilePath(ByVal customerId As Integer) As String
        Return Path.Combine(GetCustomerPath(customerId), "extensions_selected.txt")
    End Function

End Class
