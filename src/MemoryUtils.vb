Imports System.IO

''' <summary>
''' Memory streams for in-memory round trips (Customer.Clone, Helper.DeepClone).
''' </summary>
Public NotInheritable Class MemoryUtils

    Private Sub New()
    End Sub

    ''' <summary>A new, empty, growable memory stream.</summary>
    Public Shared Function GetMemoryStream() As MemoryStream
        Return New MemoryStream()
    End Function

End Class
