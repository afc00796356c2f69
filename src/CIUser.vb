' Holds one user account's directory, mail-server and profile attributes as strings, lists and
' flags in a serializable object, so other code can fill it, edit it and copy it. Both
' constructors run InitNewUser, which puts empty strings, fresh lists and 31 empty slots into most
' fields, so those fields read as empty rather than Nothing until they are set. Nearly every
' attribute is a plain pass-through property. The exceptions are objectSid, which turns Nothing
' into empty; firstchargivenname, derived from givenName; and CanChangeForwarding, derived from
' slot 15 of the indexed xData array. There are two ways to copy: CloneMS round-trips the whole
' object through BinaryFormatter for a deep copy, while Clone copies a fixed set of fields by hand
' and shares the list and photo objects with the source.
Imports System.IO, System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Needed by CloneMS: BinaryFormatter throws a SerializationException if this type, or any object
''' reachable from its fields, is not serializable. That includes whatever is stored in the two
''' photo fields.
''' </summary>
<Serializable()>
Public Class CIUser
    Implements ICloneable
    ''' <summary>
    ''' Kept non-Nothing both by InitNewUser and by the objectSid setter, which converts Nothing to
    ''' an empty string.
    ''' </summary>
    Private _objectSid As String

    'origin User
    Private _publicDelegates As New List(Of String)
    ''' <summary>
    ''' Neither InitNewUser nor Clone assigns the two Date fields, so they hold the default Date on
    ''' a new object and on any Clone result until a caller sets them.
    ''' </summary>
    Private _whenCreated As Date
    Private _whenChanged As Date
    ''' <summary>
    ''' DefaultValue is component-model metadata only and assigns nothing at run time; the empty
    ''' starting value actually comes from InitNewUser.
    ''' </summary>
    <System.ComponentModel.DefaultValue("")>
    Private _altRecipient As String
    Private _deliverAndRedirect As Boolean
    ''' <summary>
    ''' The list built by this initializer is replaced by a new one in InitNewUser, so each instance
    ''' ends up with its own fresh list either way.
    ''' </summary>
    Private _delegateBL As New List(Of String)
    Private _ExchangeHomeMDB As String
    Private _HideFromAddressLists As Boolean
    'create user form 
    Private _ExchangeID As String
    Private _body As String

    'info 
    Public InfoArr() As String
    ''' <summary>
    ''' Declared with upper bound 30, so it holds 31 slots indexed 0 to 30. InitNewUser and Clone
    ''' both loop over exactly that range, and the xData indexer throws IndexOutOfRangeException
    ''' outside it.
    ''' </summary>
    Private _xData(30) As String
    ''' <summary>
    ''' A separate array with no link to _xData, so setting one does not change the other. Neither
    ''' InitNewUser nor Clone fills it, so it stays Nothing until assigned.
    ''' </summary>
    Private _xDataArr As String()

    Private _msExchHomeServerName As String
    Private _msExchHomeServerVersion As String
    Private _msExchAssistantName As String
    Private _ExchangeSSL As Boolean
    Private _ExchangeFBA As Boolean
    Private _ExchangeVersion As String
    Private _usrAlias As String 'exchange alias


    'properties 
    Private _firstchargivenname As String
    Private _givenname As String
    Private _sn As String
    Private _initials As String
    ''' <summary>
    ''' InitNewUser does not set this field, so middleName reads Nothing on a new object rather than
    ''' an empty string.
    ''' </summary>
    Private _middleName As String
    Private _division As String
    Private _sAMAccountName As String
    Private _login As String
    Private _mail As String
    Private _sip As String
    Private _mailnick As String
    Private _displayName As String
    Private _OurDisplayName As String
    ''' <summary>
    ''' Has no field initializer; InitNewUser is what gives it a list, so MemberOf is non-Nothing
    ''' after either constructor unless a caller assigns Nothing.
    ''' </summary>
    Private _memberOf As List(Of String)
    Private _distinguishedName As String
    Private _employeeType As String
    Private _description As String
    Private _telephoneNumber As String
    Private _facsimileTelephoneNumber As String
    Private _PhysicalDeliveryOfficeName As String
    Private _otherTelephone As String

    Private _wWWHomepage As String
    Private _url As String

    Private _streetAdress As String
    Private _postOfficeBox As String
    Private _l As String
    Private _st As String
    Private _postalCode As String
    Private _CO As String
    Private _C As String

    'extrServ

    Private _UserPrincipalName As String
    Private _personalTitle As String
    Private _extensionName As String
    Private _info As String
    Private _title As String
    Private _preferredLanguage As String
    Private _department As String
    Private _departmentNumber As String
    Private _destinationIndicator As String
    Private _company As String
    Private _manager As String
    Private _cn As String
    Private _logonWorkstations As String
    Private _profilePath As String
    Private _scriptPath As String
    Private _homeDirectory As String
    Private _homeDrive As String
    Private _homePhone As String
    Private _otherHomePhone As String
    Private _pager As String
    Private _otherPager As String
    Private _mobile As String
    Private _otherMobile As String
    Private _otherFacsimileTelephoneNumber As String
    Private _ipPhone As String
    Private _otherIpPhone As String
    ''' <summary>
    ''' Typed Object, so any value can be stored here. It is not set by InitNewUser, so it starts as
    ''' Nothing.
    ''' </summary>
    Private _jpegPhoto As Object
    Private _thumbnailPhoto As Object

    ''' <summary>
    ''' InitNewUser must run before the assignment because it resets _login to empty; swapping the
    ''' two lines would discard the argument.
    ''' </summary>
    Public Sub New(login As String)
        InitNewUser()
        _login = login
    End Sub
    ''' <summary>
    ''' Leaves Login empty. Clone also builds its copy through this constructor, so these defaults
    ''' show through in any field Clone does not copy.
    ''' </summary>
    Public Sub New()
        InitNewUser()
    End Sub

    ''' <summary>
    ''' Resets most fields to empty strings, new lists and empty slots, so callers can use string
    ''' and list members on them without a Nothing check. The exceptions are middleName, division,
    ''' the photos, the dates, InfoArr and xDataArr, which keep their type defaults; the Boolean
    ''' flags not named here stay False.
    ''' </summary>
    Private Sub InitNewUser()
        ' 1
        _login = String.Empty
        _OurDisplayName = String.Empty
        _sAMAccountName = String.Empty
        _displayName = String.Empty
        _mailnick = String.Empty ' owa  
        _mail = String.Empty
        _sip = String.Empty
        _description = String.Empty

        _initials = String.Empty
        _msExchHomeServerName = String.Empty
        _msExchAssistantName = String.Empty

        ' 2.1
        _employeeType = String.Empty
        _givenname = String.Empty
        _firstchargivenname = String.Empty
        _sn = String.Empty
        _telephoneNumber = String.Empty
        _facsimileTelephoneNumber = String.Empty
        _PhysicalDeliveryOfficeName = String.Empty
        _otherTelephone = String.Empty

        _wWWHomepage = String.Empty
        _url = String.Empty

        _streetAdress = String.Empty
        _postOfficeBox = String.Empty
        _l = String.Empty
        _st = String.Empty
        _postalCode = String.Empty
        _C = String.Empty
        _CO = String.Empty

        ' 2.2
        _UserPrincipalName = String.Empty
        _info = String.Empty
        _title = String.Empty
        _preferredLanguage = String.Empty

        'user/group my own
        _department = String.Empty
        _departmentNumber = String.Empty
        _destinationIndicator = String.Empty

        ' 2.3
        _company = String.Empty
        _manager = String.Empty
        _logonWorkstations = String.Empty
        _profilePath = String.Empty
        _scriptPath = String.Empty
        _homeDirectory = String.Empty
        _homeDrive = String.Empty

        'telephones
        _homePhone = String.Empty
        _otherHomePhone = String.Empty
        _pager = String.Empty
        _otherPager = String.Empty
        _mobile = String.Empty
        _otherMobile = String.Empty
        _otherFacsimileTelephoneNumber = String.Empty
        _ipPhone = String.Empty
        _otherIpPhone = String.Empty

        'Account
        _cn = String.Empty
        _distinguishedName = String.Empty
        _personalTitle = String.Empty
        _extensionName = String.Empty
        ' Fills all 31 slots, so xData(i) starts as an empty string for every valid i, including
        ' slot 15, which CanChangeForwarding reads.
        For I As Integer = 0 To 30
            _xData(I) = String.Empty
        Next

        _ExchangeID = String.Empty
        _body = String.Empty
        ' These new lists replace any created by field initializers, so every instance owns
        ' separate membership and delegate lists from the start.
        _memberOf = New List(Of String)
        _delegateBL = New List(Of String)
        _publicDelegates = New List(Of String)
        _ExchangeHomeMDB = String.Empty
        _HideFromAddressLists = False
        _altRecipient = String.Empty
        _ExchangeVersion = String.Empty
        _msExchHomeServerVersion = String.Empty
        _usrAlias = String.Empty
        _objectSid = String.Empty
    End Sub

    Public Property objectSid As String
        Get
            Return _objectSid
        End Get
        Set(ByVal value As String)
            ' This is the only setter that normalizes Nothing; every other string setter stores
            ' Nothing as given.
            If value Is Nothing Then
                value = String.Empty
            End If
            _objectSid = value
        End Set
    End Property
    ''' <summary>
    ''' The getter hands out the live list, so a caller that adds to it changes this object
    ''' directly. The setter stores the caller's list reference as is, Nothing included.
    ''' </summary>
    Public Property publicDelegates As List(Of String)
        Get
            Return _publicDelegates
        End Get
        Set(ByVal value As List(Of String))
            _publicDelegates = value
        End Set
    End Property
    Public Property whenCreated As Date
        Get
            Return _whenCreated
        End Get
        Set(ByVal value As Date)
            _whenCreated = value
        End Set
    End Property
    Public Property whenChanged As Date
        Get
            Return _whenChanged
        End Get
        Set(ByVal value As Date)
            _whenChanged = value
        End Set
    End Property
    Public Property AltRecipient As String
        Get
            Return _altRecipient
        End Get
        Set(ByVal value As String)
            _altRecipient = value
        End Set
    End Property
    ''' <summary>
    ''' Not carried over by Clone, so a Clone result holds False here; CloneMS keeps the value.
    ''' </summary>
    Public Property DeliverAndRedirect As Boolean
        Get
            Return _deliverAndRedirect
        End Get
        Set(ByVal value As Boolean)
            _deliverAndRedirect = value
        End Set
    End Property
    Public Property delegateBL As List(Of String)
        Get
            Return _delegateBL
        End Get
        Set(ByVal value As List(Of String))
            _delegateBL = value
        End Set
    End Property
    Public Property ExchangeHomeMDB As String
        Get
            Return _ExchangeHomeMDB
        End Get
        Set(ByVal value As String)
            _ExchangeHomeMDB = value
        End Set
    End Property
    Public Property HideFromAddressLists As Boolean
        Get
            Return _HideFromAddressLists
        End Get
        Set(ByVal value As Boolean)
            _HideFromAddressLists = value
        End Set
    End Property

    ''' <summary>
    ''' Makes a deep copy by serializing the whole object into an in-memory stream and reading it
    ''' back. Lists and arrays in the copy are new instances, and every field carries over,
    ''' including those Clone skips. It throws if any reachable object is not serializable.
    ''' </summary>
    Public Function CloneMS() As CIUser
        Dim bf As New BinaryFormatter()
        Using ms As New MemoryStream()
            bf.Serialize(ms, Me)
            ' Rewinds the stream. After Serialize the position sits at the end, and Deserialize
            ' reads from the current position, so without this it would find no data.
            ms.Position = 0
            ' Assigning to the function name sets the return value; the Using block still disposes
            ' the stream when the function exits.
            CloneMS = DirectCast(bf.Deserialize(ms), CIUser)
        End Using
    End Function

    ''' <summary>
    ''' Copies by hand. The object initializer first runs the parameterless constructor, so
    ''' InitNewUser defaults land first and the listed fields then overwrite them. Any field left
    ''' out, such as Sip, usrAlias, AltRecipient, ExchangeHomeMDB, the Exchange flags and the dates,
    ''' keeps its default in the copy, so a new field must be added here to be copied.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim newUsr As New CIUser With {
            ._login = _login,
            ._sAMAccountName = _sAMAccountName,
            ._displayName = _displayName,
            ._mailnick = _mailnick,
            ._mail = _mail,
            ._description = _description,
            ._msExchHomeServerName = _msExchHomeServerName,
            ._ExchangeVersion = _ExchangeVersion,
            ._initials = _initials,
            ._jpegPhoto = _jpegPhoto,
            ._middleName = _middleName,
            ._msExchHomeServerVersion = _msExchHomeServerVersion,
            ._OurDisplayName = _OurDisplayName,
            ._thumbnailPhoto = _thumbnailPhoto,
            ._msExchAssistantName = _msExchAssistantName,
            ._employeeType = _employeeType,
            ._givenname = _givenname,
            ._firstchargivenname = _firstchargivenname,
            ._sn = _sn,
            ._telephoneNumber = _telephoneNumber,
            ._facsimileTelephoneNumber = _facsimileTelephoneNumber,
            ._PhysicalDeliveryOfficeName = _PhysicalDeliveryOfficeName,
            ._otherTelephone = _otherTelephone,
            ._wWWHomepage = _wWWHomepage,
            ._url = _url,
            ._streetAdress = _streetAdress,
            ._postOfficeBox = _postOfficeBox,
            ._l = _l,
            ._st = _st,
            ._postalCode = _postalCode,
            ._C = _C,
            ._CO = _CO,
            ._UserPrincipalName = _UserPrincipalName,
            ._info = _info,
            ._title = _title,
            ._preferredLanguage = _preferredLanguage,
            ._division = _division,
            ._department = _department,
            ._departmentNumber = _departmentNumber,
            ._destinationIndicator = _destinationIndicator,
            ._company = _company,
            ._manager = _manager,
            ._logonWorkstations = _logonWorkstations,
            ._profilePath = _profilePath,
            ._scriptPath = _scriptPath,
            ._homeDirectory = _homeDirectory,
            ._homeDrive = _homeDrive,
            ._homePhone = _homePhone,
            ._otherHomePhone = _otherHomePhone,
            ._pager = _pager,
            ._otherPager = _otherPager,
            ._mobile = _mobile,
            ._otherMobile = _otherMobile,
            ._otherFacsimileTelephoneNumber = _otherFacsimileTelephoneNumber,
            ._ipPhone = _ipPhone,
            ._otherIpPhone = _otherIpPhone,
            ._cn = _cn,
            ._distinguishedName = _distinguishedName,
            ._personalTitle = _personalTitle,
            ._extensionName = _extensionName
        }
        ' Copies slot by slot into the copy's own array, so later writes through xData on one
        ' object do not affect the other.
        For I As Integer = 0 To 30
            newUsr._xData(I) = _xData(I)
        Next
        newUsr.ExchangeID = _ExchangeID
        newUsr.Body = _body
        ' The next three assignments share list instances rather than copying them: adding a group
        ' to the copy's MemberOf also shows on the source. CloneMS gives independent lists.
        newUsr.MemberOf = _memberOf
        newUsr._delegateBL = _delegateBL
        newUsr._publicDelegates = _publicDelegates
        ' Goes through the setter, so a Nothing value would arrive as an empty string.
        newUsr.objectSid = _objectSid
        Return newUsr
    End Function

    Public Property ExchangeID As String
        Get
            Return _ExchangeID
        End Get
        Set(value As String)
            _ExchangeID = value
        End Set
    End Property

    Public Property Body As String
        Get
            Return _body
        End Get
        Set(value As String)
            _body = value
        End Set
    End Property

    ''' <summary>
    ''' A default property, so an instance can be indexed directly: user(15) is the same as
    ''' user.xData(15). Valid values of i run from 0 to 30.
    ''' </summary>
    Default Public Property xData(i As Integer) As String
        Get
            Return _xData(i)
        End Get
        Set(value As String)
            _xData(i) = value
        End Set
    End Property

    Public Property xDataArr As String()
        Get
            Return _xDataArr
        End Get
        Set(value As String())
            _xDataArr = value
        End Set
    End Property


    ''' <summary>
    ''' Returns True unless slot 15 equals "x", ignoring case. For "X", Compare returns 0, giving
    ''' False; for "" or "y" it is nonzero, giving True. Nothing also compares unequal to "x", so it
    ''' gives True.
    ''' </summary>
    Public ReadOnly Property CanChangeForwarding As Boolean

        Get
            Return String.Compare(xData(15), "x", True) <> 0
        End Get
    End Property
    Public Property msExchHomeServerName As String
        Get
            Return _msExchHomeServerName
        End Get
        Set(ByVal value As String)
            _msExchHomeServerName = value
        End Set
    End Property
    Public Property msExchHomeServerVersion As String
        Get
            Return _msExchHomeServerVersion
        End Get
        Set(ByVal value As String)
            _msExchHomeServerVersion = value
        End Set
    End Property
    Public Property msExchAssistantName As String
        Get
            Return _msExchAssistantName
        End Get
        Set(ByVal value As String)
            _msExchAssistantName = value
        End Set
    End Property
    ''' <summary>
    ''' Neither InitNewUser nor Clone sets ExchangeSSL or ExchangeFBA, so both start False and a
    ''' Clone result always has them False; CloneMS keeps their values.
    ''' </summary>
    Public Property ExchangeSSL As Boolean
        Get
            Return _ExchangeSSL
        End Get
        Set(ByVal value As Boolean)
            _ExchangeSSL = value
        End Set
    End Property
    Public Property ExchangeFBA As Boolean
        Get
            Return _ExchangeFBA
        End Get
        Set(ByVal value As Boolean)
            _ExchangeFBA = value
        End Set
    End Property
    Public Property ExchangeVersion As String
        Get
            Return _ExchangeVersion
        End Get
        Set(ByVal value As String)
            _ExchangeVersion = value
        End Set
    End Property
    ''' <summary>
    ''' Not copied by Clone; a Clone result has an empty alias from InitNewUser.
    ''' </summary>
    Public Property usrAlias As String
        Get
            Return _usrAlias
        End Get
        Set(ByVal value As String)
            _usrAlias = value
        End Set
    End Property


    ''' <summary>
    ''' The getter works from givenName rather than the stored field. For example, "Anna" gives "A",
    ''' and Nothing or "" gives "".
    ''' </summary>
    Public Property firstchargivenname As String
        Get
            ' CStr turns the Char at index 0 into a one-character string. The IsNullOrEmpty test
            ' has to come first, because indexing an empty or Nothing string would throw.
            Return If(String.IsNullOrEmpty(givenName), String.Empty, CStr(givenName(0)))
        End Get
        Set(ByVal value As String)
            _firstchargivenname = value
        End Set
    End Property
    Public Property givenName As String
        Get
            Return _givenname
        End Get
        Set(ByVal value As String)
            _givenname = value
        End Set
    End Property
    Public Property sn As String
        Get
            Return _sn
        End Get
        Set(ByVal value As String)
            _sn = value
        End Set
    End Property
    Public Property initials As String
        Get
            Return _initials
        End Get
        Set(ByVal value As String)
            _initials = value
        End Set
    End Property
    Public Property middleName As String
        Get
            Return _middleName
        End Get
        Set(ByVal value As String)
            _middleName = value
        End Set
    End Property
    ''' <summary>
    ''' Like middleName, this starts as Nothing, so string calls on it need a Nothing check; Clone
    ''' copies it.
    ''' </summary>
    Public Property division As String
        Get
            Return _division
        End Get
        Set(ByVal value As String)
            _division = value
        End Set
    End Property
    Public Property sAMAccountName As String
        Get
            Return _sAMAccountName
        End Get
        Set(ByVal value As String)
            _sAMAccountName = value
        End Set
    End Property
    ''' <summary>
    ''' Filled by New(login) after InitNewUser runs; nothing here ties it to sAMAccountName.
    ''' </summary>
    Public Property Login As String
        Get
            Return _login
        End Get
        Set(ByVal value As String)
            _login = value
        End Set
    End Property
    Public Property Mail As String
        Get
            Return _mail
        End Get
        Set(ByVal value As String)
            _mail = value
        End Set
    End Property
    ''' <summary>
    ''' Not copied by Clone, so a Clone result has an empty Sip; CloneMS keeps it.
    ''' </summary>
    Public Property Sip As String
        Get
            Return _sip
        End Get
        Set(ByVal value As String)
            _sip = value
        End Set
    End Property
    Public Property MailNickName As String
        Get
            Return _mailnick
        End Get
        Set(ByVal value As String)
            _mailnick = value
        End Set
    End Property
    Public Property DisplayName As String
        Get
            Return _displayName
        End Get
        Set(ByVal value As String)
            _displayName = value
        End Set
    End Property
    ''' <summary>
    ''' Stored separately from DisplayName; setting one leaves the other unchanged.
    ''' </summary>
    Public Property OurDisplayName As String
        Get
            Return _OurDisplayName
        End Get
        Set(ByVal value As String)
            _OurDisplayName = value
        End Set
    End Property
    ''' <summary>
    ''' A Clone result shares this same list instance with its source, so edits through either
    ''' object show in both.
    ''' </summary>
    Public Property MemberOf As List(Of String)
        Get
            Return _memberOf
        End Get
        Set(ByVal value As List(Of String))
            _memberOf = value
        End Set
    End Property
    Public Property DistinguishedName As String
        Get
            Return _distinguishedName
        End Get
        Set(ByVal value As String)
            _distinguishedName = value
        End Set
    End Property
    Public Property employeeType As String
        Get
            Return _employeeType
        End Get
        Set(ByVal value As String)
            _employeeType = value
        End Set
    End Property
    Public Property Description As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property
    Public Property TelephoneNumber As String
        Get
            Return _telephoneNumber
        End Get
        Set(ByVal value As String)
            _telephoneNumber = value
        End Set
    End Property
    Public Property FacsimileTelephoneNumber As String
        Get
            Return _facsimileTelephoneNumber
        End Get
        Set(ByVal value As String)
            _facsimileTelephoneNumber = value
        End Set
    End Property
    Public Property PhysicalDeliveryOfficeName As String
        Get
            Return _PhysicalDeliveryOfficeName
        End Get
        Set(ByVal value As String)
            _PhysicalDeliveryOfficeName = value
        End Set
    End Property
    Public Property otherTelephone As String
        Get
            Return _otherTelephone
        End Get
        Set(ByVal value As String)
            _otherTelephone = value
        End Set
    End Property
    Public Property wWWHomepage As String
        Get
            Return _wWWHomepage
        End Get
        Set(ByVal value As String)
            _wWWHomepage = value
        End Set
    End Property
    Public Property url As String
        Get
            Return _url
        End Get
        Set(ByVal value As String)
            _url = value
        End Set
    End Property
    Public Property streetAdress As String
        Get
            Return _streetAdress
        End Get
        Set(ByVal value As String)
            _streetAdress = value
        End Set
    End Property
    Public Property postOfficeBox As String
        Get
            Return _postOfficeBox
        End Get
        Set(ByVal value As String)
            _postOfficeBox = value
        End Set
    End Property
    Public Property l As String
        Get
            Return _l
        End Get
        Set(ByVal value As String)
            _l = value
        End Set
    End Property
    Public Property st As String
        Get
            Return _st
        End Get
        Set(ByVal value As String)
            _st = value
        End Set
    End Property
    Public Property postalCode As String
        Get
            Return _postalCode
        End Get
        Set(ByVal value As String)
            _postalCode = value
        End Set
    End Property

    Public Property CO As String
        Get
            Return _CO
        End Get
        Set(ByVal value As String)
            _CO = value
        End Set
    End Property

    Public Property C As String
        Get
            Return _C
        End Get
        Set(ByVal value As String)
            _C = value
        End Set
    End Property
    Public Property UserPrincipalName As String
        Get
            Return _UserPrincipalName
        End Get
        Set(ByVal value As String)
            _UserPrincipalName = value
        End Set
    End Property
    Public Property personalTitle As String
        Get
            Return _personalTitle
        End Get
        Set(ByVal value As String)
            _personalTitle = value
        End Set
    End Property
    Public Property extensionName As String
        Get
            Return _extensionName
        End Get
        Set(ByVal value As String)
            _extensionName = value
        End Set
    End Property

    Public Property info As String
        Get
            Return _info
        End Get
        Set(ByVal value As String)
            _info = value
        End Set
    End Property
    Public Property title As String
        Get
            Return _title
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property
    Public Property preferredLanguage As String
        Get
            Return _preferredLanguage
        End Get
        Set(ByVal value As String)
            _preferredLanguage = value
        End Set
    End Property
    Public Property department As String
        Get
            Return _department
        End Get
        Set(ByVal value As String)
            _department = value
        End Set
    End Property
    Public Property departmentNumber As String
        Get
            Return _departmentNumber
        End Get
        Set(ByVal value As String)
            _departmentNumber = value
        End Set
    End Property
    Public Property destinationIndicator As String
        Get
            Return _destinationIndicator
        End Get
        Set(ByVal value As String)
            _destinationIndicator = value
        End Set
    End Property

    Public Property company As String
        Get
            Return _company
        End Get
        Set(ByVal value As String)
            _company = value
        End Set
    End Property
    Public Property manager As String
        Get
            Return _manager
        End Get
        Set(ByVal value As String)
            _manager = value
        End Set
    End Property

    Public Property cn As String
        Get
            Return _cn
        End Get
        Set(ByVal value As String)
            _cn = value
        End Set
    End Property
    Public Property logonWorkstations As String
        Get
            Return _logonWorkstations
        End Get
        Set(ByVal value As String)
            _logonWorkstations = value
        End Set
    End Property
    Public Property profilePath As String
        Get
            Return _profilePath
        End Get
        Set(ByVal value As String)
            _profilePath = value
        End Set
    End Property
    Public Property scriptPath As String
        Get
            Return _scriptPath
        End Get
        Set(ByVal value As String)
            _scriptPath = value
        End Set
    End Property
    Public Property homeDirectory As String
        Get
            Return _homeDirectory
        End Get
        Set(ByVal value As String)
            _homeDirectory = value
        End Set
    End Property
    Public Property homeDrive As String
        Get
            Return _homeDrive
        End Get
        Set(ByVal value As String)
            _homeDrive = value
        End Set
    End Property
    Public Property homePhone As String
        Get
            Return _homePhone
        End Get
        Set(ByVal value As String)
            _homePhone = value
        End Set
    End Property
    Public Property otherHomePhone As String
        Get
            Return _otherHomePhone
        End Get
        Set(ByVal value As String)
            _otherHomePhone = value
        End Set
    End Property
    Public Property pager As String
        Get
            Return _pager
        End Get
        Set(ByVal value As String)
            _pager = value
        End Set
    End Property
    Public Property otherPager As String
        Get
            Return _otherPager
        End Get
        Set(ByVal value As String)
            _otherPager = value
        End Set
    End Property
    Public Property mobile As String
        Get
            Return _mobile
        End Get
        Set(ByVal value As String)
            _mobile = value
        End Set
    End Property
    Public Property otherMobile As String
        Get
            Return _otherMobile
        End Get
        Set(ByVal value As String)
            _otherMobile = value
        End Set
    End Property
    Public Property otherFacsimileTelephoneNumber As String
        Get
            Return _otherFacsimileTelephoneNumber
        End Get
        Set(ByVal value As String)
            _otherFacsimileTelephoneNumber = value
        End Set
    End Property
    Public Property ipPhone As String
        Get
            Return _ipPhone
        End Get
        Set(ByVal value As String)
            _ipPhone = value
        End Set
    End Property
    Public Property otherIpPhone As String
        Get
            Return _otherIpPhone
        End Get
        Set(ByVal value As String)
            _otherIpPhone = value
        End Set
    End Property
    ''' <summary>
    ''' Clone copies only the reference, so a clone and its source point at the same photo object.
    ''' CloneMS copies the object and needs it to be serializable.
    ''' </summary>
    Public Property jpegPhoto As Object
        Get
            Return _jpegPhoto
        End Get
        Set(ByVal value As Object)
            _jpegPhoto = value
        End Set
    End Property
    ''' <summary>
    ''' Handled the same way as jpegPhoto by both copy methods: shared by Clone, copied through
    ''' serialization by CloneMS.
    ''' </summary>
    Public Property thumbnailPhoto As Object
        Get
            Return _thumbnailPhoto
        End Get
        Set(ByVal value As Object)
            _thumbnailPhoto = value
        End Set
    End Property

End Class
