''' <summary>
''' Holds one user's absence and forwarding settings as a mutable record: the date range, time-zone
''' and time strings, forwarding target, notes, category, Exchange item keys and the WLB flags and
''' dates. Most properties simply read or write a backing field, but a few read-only views derive
''' values from the others. The OutOfOffice flag is the shared state behind that derivation: it
''' moves ScheduleControlTo one day later and replaces or blanks the category in CategoryName.
''' Because the CategoryName setter checks OutOfOffice, set OutOfOffice first. Clone gives callers
''' an independent copy of every field to edit.
''' </summary>
Public Class UserPropertiesInfo
    Implements ICloneable

#Region "Private members"
    ''' <summary>
    ''' String fields start as String.Empty, so their getters return an empty string rather than
    ''' Nothing until a caller assigns Nothing.
    ''' </summary>
    Private _sAMAccountName As String = String.Empty
    ''' <summary>
    ''' Date fields that have no initializer hold the default Date value, 1 January 0001 at
    ''' midnight, until they are assigned.
    ''' </summary>
    Private _from As Date
    Private _to As Date
    Private _userTimeZone As String = String.Empty
    Private _forward As String = String.Empty
    Private _forwardDGN As String = String.Empty
    Private _toMeToo As Boolean = False
    Private _forwardInfoOnly As Boolean = False
    Private _notes As String = String.Empty
    Private _NoteXtnd As String = String.Empty
    Private _category As String = String.Empty
    Private _categoryID As Integer = 0
    ''' <summary>
    ''' Defaults to True, so a new instance counts as out-of-office until a caller clears the flag.
    ''' This changes ScheduleControlTo and both directions of CategoryName.
    ''' </summary>
    Private _isOOF As Boolean = True
    Private _tfrom As String = String.Empty
    Private _tto As String = String.Empty
    Private _template As String = String.Empty
    Private _ExchangeID As String = String.Empty
    Private _ChangeKey As String = String.Empty
    Private _MasterKey As String = String.Empty
    Private _eMail As String = String.Empty
    Private _IsReadComplete As Boolean = False
    Private _Switchfrom As Date
    ''' <summary>
    ''' Starts at 2 rather than 0. Clone carries over whatever value it holds.
    ''' </summary>
    Private _extSend As Integer = 2
    Private _AppointmentType As Integer = 0
    Private _wlbActive As Boolean = False
    Private _WLBJustWLB As Boolean = False
    Private _wlbAllowPrivate As Boolean = False
    Private _wlbStart As Date
    Private _wlbdeliver As Date
#End Region

#Region "Properties"
    Public Property ExtSend As Integer
        Get
            Return _extSend
        End Get
        Set(value As Integer)
            _extSend = value
        End Set
    End Property
    Public Property AppointmentType As Integer
        Get
            Return _AppointmentType
        End Get
        Set(value As Integer)
            _AppointmentType = value
        End Set
    End Property
    Public Property UserTimezone As String
        Get
            Return _userTimeZone
        End Get
        Set(value As String)
            _userTimeZone = value
        End Set
    End Property
    Public Property SAMAccountName As String
        Get
            Return _sAMAccountName
        End Get
        Set(value As String)
            _sAMAccountName = value
        End Set
    End Property
    Public Property From As Date
        Get
            Return _from
        End Get
        Set(value As Date)
            _from = value
        End Set
    End Property
    Public Property Switchfrom As Date
        Get
            Return _Switchfrom
        End Get
        Set(value As Date)
            _Switchfrom = value
        End Set
    End Property
    ''' <summary>
    ''' The name is bracketed because To is a Visual Basic keyword. Callers can write obj.To without
    ''' the brackets.
    ''' </summary>
    Public Property [To] As Date
        Get
            Return _to
        End Get
        Set(value As Date)
            _to = value
        End Set
    End Property
    Public ReadOnly Property ScheduleControlTo As Date
        Get
            If OutOfOffice = True Then
                ' When the entry is out-of-office, one day is added to the end date. For example,
                ' a To of 3 May midnight yields 4 May midnight. Otherwise the stored To is
                ' returned unchanged.
                Return [To].AddDays(1)
            Else
                Return [To]
            End If
        End Get
    End Property
    Public ReadOnly Property ScheduleDescription As String
        Get
            ' When no forward target is set, either empty or Nothing, or when ForwardInfoOnly is
            ' True, the description is just the notes text.
            If String.IsNullOrEmpty(_forward) = True OrElse ForwardInfoOnly = True Then
                Return _notes
            Else
                ' The format string comes from the language container chosen by
                ' gSettings.UserLanguage. Notes is passed as the first format argument and the
                ' forward target as the second. The result therefore depends on that format
                ' string's placeholders.
                Return String.Format(clr(gSettings.UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.InfoForwardinfo), _notes, _forward)
            End If
        End Get
    End Property
    Public ReadOnly Property ForwardsAMAccountName As String
        Get
            ' A forward value with no "[" is returned whole, as the account name.
            If _forward.Contains("[") = False Then
                Return Forward
            Else
                ' For a value such as "Some Name [abc]", this takes everything after the first
                ' "[", giving "abc]".
                Dim sTMP As String = Forward.Substring(Forward.IndexOf("[") + 1)
                ' This cuts the text at its first "]", so "abc]" becomes "abc". Only the first
                ' bracketed part is used.
                sTMP = sTMP.Substring(0, sTMP.IndexOf("]"))
                Return sTMP
            End If
        End Get
    End Property
    Public Property Forward As String
        Get
            Return _forward
        End Get
        Set(value As String)
            _forward = value
        End Set
    End Property
    Public Property ForwardDGN As String
        Get
            Return _forwardDGN
        End Get
        Set(value As String)
            _forwardDGN = value
        End Set
    End Property
    Public Property ToMeToo As Boolean
        Get
            Return _toMeToo
        End Get
        Set(value As Boolean)
            _toMeToo = value
        End Set
    End Property
    ' Vertretung: Nur in Notizen benachrichtigen
    Public Property ForwardInfoOnly As Boolean
        Get
            Return _forwardInfoOnly
        End Get
        Set(value As Boolean)
            _forwardInfoOnly = value
        End Set
    End Property
    Public Property Notes As String
        Get
            Return _notes
        End Get
        Set(value As String)
            _notes = value
        End Set
    End Property
    Public Property NoteXtnd As String
        Get
            Return _NoteXtnd
        End Get
        Set(value As String)
            _NoteXtnd = value
        End Set
    End Property
    Public Property Category As String
        Get
            Return _category
        End Get
        Set(value As String)
            _category = value
        End Set
    End Property
    Public Property CategoryID As Integer
        Get
            Return _categoryID
        End Get
        Set(value As Integer)
            _categoryID = value
        End Set
    End Property
    Public Property CategoryName As String
        Get
            ' While OutOfOffice is True, the getter ignores the stored category and returns a
            ' fixed label. The stored _category stays untouched.
            If OutOfOffice = True Then
                Return "Abwesend/Out-Of-Office"
            Else
                Return _category
            End If
        End Get
        Set(value As String)
            ' While OutOfOffice is True, any assigned value is replaced by String.Empty before it
            ' is stored. If OutOfOffice is set only afterwards, the category has already been
            ' written. The Category property writes _category without this check.
            If OutOfOffice = True Then value = String.Empty
            _category = value
        End Set
    End Property
    Public Property OutOfOffice As Boolean
        Get
            Return _isOOF
        End Get
        Set(value As Boolean)
            _isOOF = value
        End Set
    End Property
    Public Property TFrom As String
        Get
            Return _tfrom
        End Get
        Set(value As String)
            _tfrom = value
        End Set
    End Property
    Public Property TTo As String
        Get
            Return _tto
        End Get
        Set(value As String)
            _tto = value
        End Set
    End Property
    Public Property Template As String
        Get
            Return _template
        End Get
        Set(value As String)
            _template = value
        End Set
    End Property
    Public Property ExchangeID As String
        Get
            Return _ExchangeID
        End Get
        Set(value As String)
            _ExchangeID = value
        End Set
    End Property
    Public Property ChangeKey As String
        Get
            Return _ChangeKey
        End Get
        Set(value As String)
            _ChangeKey = value
        End Set
    End Property
    Public Property MasterKey As String
        Get
            Return _MasterKey
        End Get
        Set(value As String)
            _MasterKey = value
        End Set
    End Property
    Public Property eMail As String
        Get
            Return _eMail
        End Get
        Set(value As String)
            _eMail = value
        End Set
    End Property
    Public Property IsReadComplete As Boolean
        Get
            Return _IsReadComplete
        End Get
        Set(value As Boolean)
            _IsReadComplete = value
        End Set
    End Property
    Public Property WLBActive As Boolean
        Get
            Return _wlbActive
        End Get
        Set(value As Boolean)
            _wlbActive = value
        End Set
    End Property
    Public Property WLBJustWLB As Boolean
        Get
            Return _WLBJustWLB
        End Get
        Set(value As Boolean)
            _WLBJustWLB = value
        End Set
    End Property
    Public Property WlbAllowPrivate As Boolean
        Get
            Return _wlbAllowPrivate
        End Get
        Set(value As Boolean)
            _wlbAllowPrivate = value
        End Set
    End Property
    Public Property WLBStart As Date
        Get
            Return _wlbStart
        End Get
        Set(value As Date)
            _wlbStart = value
        End Set
    End Property
    Public Property WLBDeliver As Date
        Get
            Return _wlbdeliver
        End Get
        Set(value As Date)
            _wlbdeliver = value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Builds a new instance and copies every private field into it through an object initializer.
    ''' This works because code inside the class may set private members of another instance of the
    ''' same class. Fields are copied directly, so the CategoryName rule is not applied. A field
    ''' added to the class must also be added here, or clones will silently keep its default. The
    ''' return type is Object, so callers need to cast the result back to UserPropertiesInfo.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' Strings are immutable and Dates, Integers and Booleans are value types. A shallow copy
        ' is therefore enough: changing the clone's properties never changes the source instance.
        Return New UserPropertiesInfo With {._sAMAccountName = Me._sAMAccountName, ._from = Me._from, ._to = Me._to, ._userTimeZone = Me._userTimeZone, ._forward = Me._forward, ._forwardDGN = Me._forwardDGN, ._toMeToo = Me._toMeToo, ._forwardInfoOnly = Me._forwardInfoOnly, ._notes = Me._notes, ._NoteXtnd = Me._NoteXtnd, ._category = Me._category, ._categoryID = Me._categoryID, ._isOOF = Me._isOOF, ._tfrom = Me._tfrom, ._tto = Me._tto, ._template = Me._template, ._ExchangeID = Me._ExchangeID, ._ChangeKey = Me._ChangeKey, ._MasterKey = Me._MasterKey, ._eMail = Me._eMail, ._IsReadComplete = Me._IsReadComplete, ._Switchfrom = Me._Switchfrom, ._extSend = Me._extSend, ._AppointmentType = Me._AppointmentType, ._wlbActive = Me._wlbActive, ._WLBJustWLB = Me._WLBJustWLB, ._wlbAllowPrivate = Me._wlbAllowPrivate, ._wlbStart = Me._wlbStart, ._wlbdeliver = Me._wlbdeliver}
    End Function
#End Region

End Class
