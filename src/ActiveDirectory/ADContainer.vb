' Represents a directory container, created through GetContainer, which builds an instance and
' runs the inherited Fetch with the given entry and optional cache.
Imports System.DirectoryServices
Imports System.Runtime.Serialization

Namespace ActiveDirectory

<Serializable(), DataContract()> _
Public Class ADContainer
    Inherits ADObject


    Public Shared Function GetContainer(ByVal de As DirectoryEntry, ByVal cache As ADCache) As ADContainer
        Dim c As New ADContainer
        c.Fetch(de, cache)
        Return (c)
    End Function
    Protected Sub New()
        ' no direct instantiation...
        ' use factory method iso
    End Sub

End Class


End Namespace
