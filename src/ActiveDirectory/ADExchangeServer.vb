' Represents an Exchange server directory object whose version is read from the serialNumber
' attribute and whose mailbox stores are gathered during Fetch by a subtree search for
' msExchPrivateMDB objects under the entry. Being MustInherit, it can only be created as a
' subclass instance.
Imports System.DirectoryServices
Imports System.Runtime.Serialization

Namespace ActiveDirectory

    <Serializable()> _
    <DataContract()> _
    Public MustInherit Class ADExchangeServer
        Inherits ADObject

#Region "Properties"
        ''' <summary>
        ''' Starts as an empty list, so MailboxStores returns a list rather than Nothing before
        ''' Fetch has run.
        ''' </summary>
        Private _mailBoxStores As New List(Of ADObject)
        Public ReadOnly Property Version As String
            Get
                Return GetStringProperty("serialNumber")
            End Get
        End Property
        Public ReadOnly Property MailboxStores As List(Of ADObject)
            Get
                Return _mailBoxStores
            End Get
        End Property
#End Region

#Region "Construction"
        Public Shared Function GetExchangeServer(ByVal de As DirectoryEntry, cache As ADCache) As ADExchangeServer
            Dim pickUpDirectoryPath As String = ADController.GetPropertyAsString(de, "msExchTransportPickupDirectoryPath")
            Return Nothing
        End Function
        Public Overrides Sub Fetch(ByVal de As System.DirectoryServices.DirectoryEntry, cache As ADCache)
            MyBase.Fetch(de, cache)
            ' Runs after the base fetch has loaded the shared attributes; the assignment replaces
            ' any earlier list instead of appending to it.
            _mailBoxStores = ADController.SearchADObjects(de, "(objectClass=msExchPrivateMDB)", SearchScope.Subtree)
        End Sub
        Public Shared Function GetExchangeServer(ByVal de As DirectoryEntry) As ADExchangeServer
            Return GetExchangeServer(de, Nothing)
        End Function
        Protected Sub New()
            MyBase.New()
        End Sub
#End Region

    End Class
End Namespace
