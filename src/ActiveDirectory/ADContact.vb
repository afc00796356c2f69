' Wraps a directory contact entry, built only through the shared GetContact factories, which
' create an instance and call Fetch. Fetch lets the base class load properties from the entry
' first. When a cache holds this contact, Fetch swaps in the cached values; when a cache is given
' but lacks it, Fetch stores the freshly loaded values. Comment and TelephoneNumber re-expose the
' base members so the class can implement IADMailRecipient.
Imports System.DirectoryServices
Imports System.Runtime.Serialization

Namespace ActiveDirectory


<Serializable(), DataContract()> _
Public Class ADContact
    Inherits ADOrganizationalPerson
    Implements IADMailRecipient


    Public Shared Function GetContact(ByVal de As DirectoryEntry, ByVal cache As ADCache) As ADContact
        Dim c As New ADContact
        c.Fetch(de, cache)
        Return (c)
    End Function
    Public Shared Function GetContact(ByVal de As DirectoryEntry) As ADContact
        ' Passing Nothing skips both cache branches in Fetch, so the contact keeps only what the
        ' base fetch read from the entry.
        Return ADContact.GetContact(de, Nothing)
    End Function
    Private Sub New()
        ' no direct instantiation...
        ' use factory method iso
    End Sub
    Public Overrides Sub Fetch(ByVal de As DirectoryEntry, ByVal cache As galnetix.ActiveDirectory.ADCache)

        ' This must run first, because the else branch caches Me.Properties, which this call
        ' fills.
        MyBase.Fetch(de, cache)
        'Me.Properties = These properties were already fetched by my parent(OrganizationalPerson)

        If cache IsNot Nothing AndAlso cache.CacheContains(Me) Then
            'YES! ==> Fetch myself out of the cache and we're done...
            Dim myProps As Dictionary(Of String, Object) = cache.GetFromCache(Me)
            ' Clearing first makes the cached values replace, rather than merge with, what
            ' MyBase.Fetch just loaded.
            Me.Properties.Clear()
            For Each kvp As KeyValuePair(Of String, Object) In myProps
                Me.Properties.Add(kvp.Key, kvp.Value)
            Next
            cache.AddToCache(Me) 'Refreshes my position in the LRU list...
        Else
            'NO! ==> Then I need to fetch myself from the DirectoryEntry and add to cache
            If cache IsNot Nothing Then
                cache.AddToCache(Me, Me.Properties)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Shadows re-declares the inherited member only to attach the Implements clause; it stores
    ''' nothing itself and defers to MyBase.
    ''' </summary>
    Public Shadows Property Comment() As String Implements IADMailRecipient.Comment
        Get
            Return MyBase.Comment
        End Get
        Set(ByVal Value As String)
            MyBase.Comment = Value
        End Set
    End Property

    Public ReadOnly Property LegacyExchangeDN() As String Implements IADMailRecipient.LegacyExchangeDN
        Get
            Return GetStringPropertyPublic("legacyExchangeDN")
        End Get
    End Property


    Public Shadows Property TelephoneNumber() As String Implements IADMailRecipient.TelephoneNumber
        Get
            Return MyBase.TelephoneNumber
        End Get
        Set(ByVal Value As String)
            MyBase.TelephoneNumber = Value
        End Set
    End Property

    Private Shared _stringAttributeList() As String
    Private Shared ReadOnly Property StringAttributeList() As String()
        Get
            ' The array is built on the first read and reused afterwards.
            If _stringAttributeList Is Nothing Then
                _stringAttributeList = New String() { _
                    "legacyExchangeDN" _
                }
            End If
            Return _stringAttributeList
        End Get
    End Property

End Class


End Namespace
