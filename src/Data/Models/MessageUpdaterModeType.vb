Imports System.ComponentModel.DataAnnotations

Namespace Data.Models
''' <summary>
''' Specifies the mode of the message updater service
''' </summary>
Public Enum MessageUpdaterModeType
    ''' <summary>
    ''' Standard is 0, so a field never assigned reads as Standard mode.
    ''' </summary>
    Standard = 0
    External = 1
    Internal = 2
End Enum

End Namespace
