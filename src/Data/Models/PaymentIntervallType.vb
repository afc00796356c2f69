Imports System.ComponentModel.DataAnnotations

Namespace Data.Models
''' <summary>
''' Specifies the payment intervall used for a service
''' </summary>
Public Enum PaymentIntervallType
    ''' <summary>
    ''' Monthly is 0, so a field never assigned reads as Monthly.
    ''' </summary>
    Monthly = 0
    Yearly = 1
End Enum

End Namespace
