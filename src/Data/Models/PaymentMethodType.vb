Imports System.ComponentModel.DataAnnotations

Namespace Data.Models
''' <summary>
''' Specifies one of the supported payment methods
''' </summary>
Public Enum PaymentMethodType
    ''' <summary>
    ''' No member has value 0, so an unassigned field holds a value with no name.
    ''' </summary>
    Invoice = 1
    DirectDebit = 2
    Cash = 3
    Paypal = 4
    Prepay = 5
    CreditCard = 6
End Enum

End Namespace
