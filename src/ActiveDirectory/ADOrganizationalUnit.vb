' Wraps an organizational unit as an ADContainer. After the container fetch, it stores the full
' property set in the given cache so later fetches with that cache can reuse the values.
Imports System.Runtime.Serialization
Imports System.DirectoryServices

Namespace ActiveDirectory

    <Serializable()> _
    <DataContract()> _
    Public Class ADOrganizationalUnit
        Inherits ADContainer

#Region "Construction"
        Public Shared Function GetOrganizationalUnit(ByVal de As DirectoryEntry, cache As ADCache) As ADOrganizationalUnit
            Dim ou As New ADOrganizationalUnit()
            ou.Fetch(de, cache)
            Return ou
        End Function
        Public Overrides Sub Fetch(ByVal de As DirectoryEntry, cache As ADCache)
            ' The base fetch must run first so Properties is complete before it is handed to the
            ' cache.
            MyBase.Fetch(de, cache)

            If cache IsNot Nothing Then
                cache.AddToCache(Me, Me.Properties)
            End If
        End Sub
        Protected Sub New()
            MyBase.New()
        End Sub
#End Region

    End Class
End Namespace
