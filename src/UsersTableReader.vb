''' <summary>
''' Carries one user's settings as read/write properties with no validation or logic. String fields
''' start as empty strings rather than Nothing, so values read before assignment need no null check,
''' and every Boolean flag starts False.
''' </summary>
Public Class UsersTableReader
    Private _Usr_id As String = String.Empty
    Private _Username As String = String.Empty
    Private _UserAlias As String = String.Empty
    Private _Language As String = String.Empty
    ''' <summary>
    ''' No initializer needed: a Boolean field defaults to False, matching the explicit value on
    ''' _bUserIsAdmin.
    ''' </summary>
    Private _ShowForwardPanel As Boolean
    Private _ShowDateButton As Boolean
    Private _bUserIsAdmin As Boolean = False
    Private _ShowOnlyThisGrp As String = String.Empty

    Public Property Usr_id() As String
        Get
            Return _Usr_id
        End Get
        Set(value As String)
            ' Like every setter here, this accepts Nothing, which replaces the empty-string
            ' default, so the no-null guarantee holds only until assignment.
            _Usr_id = value
        End Set
    End Property

    Public Property Username() As String
        Get
            Return _Username
        End Get
        Set(value As String)
            _Username = value
        End Set
    End Property

    Public Property UserAlias() As String
        Get
            Return _UserAlias
        End Get
        Set(value As String)
            _UserAlias = value
        End Set
    End Property

    Public Property Language() As String
        Get
            Return _Language
        End Get
        Set(value As String)
            _Language = value
        End Set
    End Property

    Public Property ShowForwardPanel() As Boolean
        Get
            Return _ShowForwardPanel
        End Get
        Set(value As Boolean)
            _ShowForwardPanel = value
        End Set
    End Property

    Public Property ShowDateButton() As Boolean
        Get
            Return _ShowDateButton
        End Get
        Set(value As Boolean)
            _ShowDateButton = value
        End Set
    End Property

    Public Property bUserIsAdmin() As Boolean
        Get
            Return _bUserIsAdmin
        End Get
        Set(value As Boolean)
            _bUserIsAdmin = value
        End Set
    End Property

    ''' <summary>
    ''' Text, not a flag, despite sharing the Show prefix with the Boolean properties above.
    ''' </summary>
    Public Property ShowOnlyThisGrp() As String
        Get
            Return _ShowOnlyThisGrp
        End Get
        Set(value As String)
            _ShowOnlyThisGrp = value
        End Set
    End Property
End Class
