' Picks the ADObject subclass for a directory entry by testing its objectClass values in a fixed
' order and calling that subclass's factory with the cache. Order matters because objectClass is
' multi-valued, so an entry listing both user and contact becomes an ADUser. An entry matching
' none of the classes falls back to a plain ADObject, loaded without the cache.
Imports System.DirectoryServices

Namespace ActiveDirectory
    Public Class ADObjectFactory
        Private Sub New()
        End Sub

        Public Shared Function GetADObject(ByVal de As DirectoryEntry, ByVal cache As ADCache) As ADObject
            If de.Properties("objectClass").Contains("user") Then
                Return ADUser.GetUser(de, cache)
            ElseIf de.Properties("objectClass").Contains("contact") Then
                Return ADContact.GetContact(de, cache)
            ElseIf de.Properties("objectClass").Contains("group") Then
                Return ADGroup.GetGroup(de, cache)
            ElseIf de.Properties("objectClass").Contains("msExchExchangeServer") Then
                Return ADExchangeServer.GetExchangeServer(de, cache)
            ElseIf de.Properties("objectClass").Contains("container") Then
                Return ADContainer.GetContainer(de, cache)
            ElseIf de.Properties("objectClass").Contains("organizationalUnit") Then
                Return ADOrganizationalUnit.GetOrganizationalUnit(de, cache)
            Else
                Return ADObject.GetObject(de)
            End If
        End Function

    End Class
End Namespace
