Imports System.ComponentModel.DataAnnotations

Namespace Data.Models
''' <summary>
''' Specifies the type of usage of user defined lists
''' </summary>
Public Enum GroupModeType
    ''' <summary>
    ''' Zero is the default value, so a field never assigned reads as Unset.
    ''' </summary>
    Unset = 0
    NoGroup = 1
    OneGroupForAll = 2
    MultipleGroups = 3
End Enum

End Namespace
