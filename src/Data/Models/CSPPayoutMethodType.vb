Imports System.ComponentModel.DataAnnotations

Namespace Data.Models
''' <summary>
''' Specifies the payout method selected by the cloud service provider on payment
''' </summary>
Public Enum CSPPayoutMethodType
    ''' <summary>
    ''' Zero is the default of an unassigned field, so unset reads as NotSelected.
    ''' </summary>
    NotSelected = 0
    Bank = 1
    MonsumCredit = 2
End Enum

End Namespace
