Imports System

''' <summary>
''' Holds forwarding settings as three independent values. The setters store their input without
''' validation, so a Nothing recipient is accepted and still reads as disabled.
''' </summary>
Public Class ForwardInfo
    ''' <summary>
    ''' Starts empty, so a new instance reports Enabled as False until a recipient is set.
    ''' </summary>
    Private _altRecipient As String = String.Empty
    Private _deliverAndRedirect As Boolean = False
    Private _infoOnly As Boolean = False

    ''' <summary>
    ''' Forwarding counts as on only when AltRecipient is non-empty. DeliverAndRedirect and InfoOnly
    ''' do not affect this.
    ''' </summary>
    Public ReadOnly Property Enabled As Boolean
        Get
            Return Not String.IsNullOrEmpty(AltRecipient)
        End Get
    End Property

    Public Property AltRecipient As String
        Get
            Return _altRecipient
        End Get
        Set(ByVal value As String)
            ' Whitespace-only text is stored as given and makes Enabled True, because only null or
            ' empty is checked.
            _altRecipient = value
        End Set
    End Property

    Public Property DeliverAndRedirect As Boolean
        Get
            Return _deliverAndRedirect
        End Get
        Set(ByVal value As Boolean)
            _deliverAndRedirect = value
        End Set
    End Property

    Public Property InfoOnly As Boolean
        Get
            Return _infoOnly
        End Get
        Set(ByVal value As Boolean)
            _infoOnly = value
        End Set
    End Property

End Class
