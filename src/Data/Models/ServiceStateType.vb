Imports System.ComponentModel.DataAnnotations

Namespace Data.Models
''' <summary>
''' Specifies the state of a service on the cloud portal
''' </summary>
Public Enum ServiceStateType
    Unregistered = 0
    Trial = 1
    Active = 2
    Cancelled = 3
    ''' <summary>
    ''' Values 4 to 7 have no member; casting such a number gives an unnamed value.
    ''' </summary>
    Delayed = 8
    Expired = 9
End Enum

End Namespace
