' Represents a directory group, adding description, mail and member list to the common attributes
' loaded by ADObject. A group is filled either from an IADSource or from a DirectoryEntry. With an
' entry, an ADCache that already holds the object supplies the values instead of server reads; on
' a miss the values are read from the entry and the result is stored in the cache. Description and
' Mail edits go to the change cache and reach the directory only through CommitChanges.
Imports System.DirectoryServices
Imports System.Runtime.Serialization

Namespace ActiveDirectory

    <Serializable()> _
    <DataContract()> _
    Public Class ADGroup
        Inherits ADObject

        ''' <summary>
        ''' Single-valued attributes read from the entry on a cache miss. This field hides the base
        ''' list of the same name, so ADObject.Fetch still loads its own list first.
        ''' </summary>
        Public Shared ReadOnly StringAttributeList() As String = {"Description", "mail"}

#Region "Construction"
        ''' <summary>
        ''' The base source fetch runs FetchADObject before FetchADGroup, so the group-specific load
        ''' sees the common attributes already in place.
        ''' </summary>
        Public Overrides Sub Fetch(adSource As IADSource)
            MyBase.Fetch(adSource)
            adSource.FetchADGroup(Me)
        End Sub

        Public Shared Function GetGroup(adSource As IADSource) As ADGroup
            Dim group As New ADGroup()
            group.Fetch(adSource)
            Return group
        End Function

        Public Shared Function GetGroup(ByVal de As DirectoryServices.DirectoryEntry, cache As ADCache) As ADGroup
            Dim group As New ADGroup()
            group.Fetch(de, cache)
            Return group
        End Function

        Public Shared Function GetGroup(ByVal de As DirectoryEntry) As ADGroup
            Return GetGroup(de, Nothing)
        End Function

        Protected Overrides Sub Update(de As DirectoryEntry)
            MyBase.Update(de)
        End Sub

        Public Overrides Sub Fetch(de As System.DirectoryServices.DirectoryEntry, cache As ADCache)
            MyBase.Fetch(de, cache)

            ' On a cache hit, everything the base fetch just loaded, including objectGUID and
            ' whenChanged, is cleared and replaced by the cached dictionary, so only what the
            ' cache holds survives.
            If cache IsNot Nothing AndAlso cache.CacheContains(Me) Then
                Dim values = cache.GetFromCache(Me)
                Properties.Clear()
                For Each item In values
                    Properties.Add(item.Key, item.Value)
                Next
                cache.AddToCache(Me)
            Else
                'загружаем с сервера (если нужно)
                For Each prop In StringAttributeList
                    SetStringProperty(prop, ADController.GetProperty(Of String)(de, prop, String.Empty))
                Next
                ' An empty array is stored as a real value because SetObjectProperty drops only
                ' Nothing; Members then yields an empty array instead of Nothing.
                SetObjectProperty("MEMBER", ADController.GetProperty(Of String())(de, "MEMBER", New String() {}))

                If cache IsNot Nothing Then
                    ' The full property dictionary is cached only after a server read, so the next
                    ' fetch with the same cache takes the branch above and skips the entry reads.
                    cache.AddToCache(Me, Me.Properties)
                End If
            End If
        End Sub

        Private Sub New()
            MyBase.New()
        End Sub
#End Region

#Region "Properties"
        Public Property Description() As String
            Get
                Return CType(GetStringPropertyPublic("Description"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("Description", value)
            End Set
        End Property

        Public Property Mail() As String
            Get
                Return CType(GetStringPropertyPublic("mail"), String)
            End Get
            Set(ByVal value As String)
                SetPropertyPublic("mail", value)
            End Set
        End Property

        ''' <summary>
        ''' Looks in the change cache first, but no setter puts MEMBER there, so the value comes
        ''' from the fetched properties.
        ''' </summary>
        Public ReadOnly Property Members() As IEnumerable(Of String)
            Get
                Return DirectCast(Me.GetPropertyPublic("MEMBER"), String())
            End Get
        End Property
#End Region

    End Class
End Namespace
