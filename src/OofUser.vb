Imports System.Collections.Generic
Imports Independentsoft.Exchange

''' <summary>
''' Holds one user's directory attribute values together with the user's Exchange out-of-office
''' settings. Equality depends on Mail alone.
''' </summary>
Public Class OofUser
    ''' <summary>
    ''' The login seeds Login, sAMAccountName and Mail alike. Callers replace Mail or sAMAccountName
    ''' separately when the directory values differ.
    ''' </summary>
    Public Sub New(ByVal login As String)
        ' Login keeps the raw argument. Later changes to sAMAccountName or Mail leave Login
        ' untouched, and assigning Login afterwards does not carry over to the other two.
        Me._login = login
        Me._sAMAccountName = login
        ' Equals and GetHashCode read only Mail. So two instances built from the same login, say
        ' "abc", compare equal and hash alike until a caller replaces Mail on one of them.
        Me._mail = login
        ' Most string members start as empty rather than Nothing, so they can be read without a
        ' null check. The members this constructor does not assign stay Nothing until set. These
        ' include initials, middleName, division, C, msExchAssistantName, oofTimeFrom, oofTimeTo,
        ' EventSubject and altDepartment.
        Me._OurDisplayName = String.Empty
        Me._ExchangeID = String.Empty
        Me._displayName = String.Empty
        Me._mailnick = String.Empty
        Me._oofFrom = String.Empty
        Me._oofTo = String.Empty
        Me._oofAt = String.Empty
        Me._oofBack = String.Empty
        ' Boolean already starts as False, so this line only states the start value.
        ' DeliverAndRedirect and HideFromAddressLists get the same False with no assignment at
        ' all.
        Me._fwdInfoOnly = False
        Me._description = String.Empty
        ' MemberOf has no field initializer, so this line is what turns it into an empty list.
        ' Without it a new instance's MemberOf would be Nothing.
        _memberOf = New List(Of String)
        Me._givenname = String.Empty
        Me._firstchargivenname = String.Empty
        Me._sn = String.Empty
        Me._telephoneNumber = String.Empty
        Me._facsimileTelephoneNumber = String.Empty
        Me._PhysicalDeliveryOfficeName = String.Empty
        Me._otherTelephone = String.Empty
        Me._wWWHomepage = String.Empty
        Me._url = String.Empty
        Me._streetAdress = String.Empty
        Me._postOfficeBox = String.Empty
        Me._l = String.Empty
        Me._st = String.Empty
        Me._postalCode = String.Empty
        Me._CO = String.Empty
        Me._UserPrincipalName = String.Empty
        Me._info = String.Empty
        Me._title = String.Empty
        Me._preferredLanguage = String.Empty
        Me._department = String.Empty
        Me._company = String.Empty
        Me._manager = String.Empty
        Me._logonWorkstations = String.Empty
        Me._profilePath = String.Empty
        Me._scriptPath = String.Empty
        Me._homeDirectory = String.Empty
        Me._homeDrive = String.Empty
        Me._homePhone = String.Empty
        Me._otherHomePhone = String.Empty
        Me._pager = String.Empty
        Me._otherPager = String.Empty
        Me._mobile = String.Empty
        Me._otherMobile = String.Empty
        Me._otherFacsimileTelephoneNumber = String.Empty
        Me._ipPhone = String.Empty
        Me._otherIpPhone = String.Empty
        Me._cn = String.Empty
        Me._distinguishedName = String.Empty
        Me._personalTitle = String.Empty
        Me._extensionName = String.Empty
        Me._personalInfo = String.Empty
        Me._altRecipient = String.Empty
        Me._altRecipientmail = String.Empty
        Me._altRecipienttelephoneNumber = String.Empty
        Me._altRecipientfacsimileTelephoneNumber = String.Empty
        Me._altRecipientmobile = String.Empty
        Me._AltRecipienthomePhone = String.Empty
        Me._altgivenname = String.Empty
        Me._altsn = String.Empty
        Me._altdisplayname = String.Empty
        Me._altPhysicalDeliveryOfficeName = String.Empty
        Me._alttitle = String.Empty
        ' The loop bounds must match the array sizes. _xData(15) has 16 slots (0 to 15) and
        ' _altxData(14) has 15 slots (0 to 14). If an array is resized without the loop, the extra
        ' slots stay Nothing or the loop throws IndexOutOfRangeException.
        For i As Integer = 0 To 15
            Me._xData(i) = String.Empty
        Next
        For i As Integer = 0 To 14
            Me._altxData(i) = String.Empty
        Next
        Me._objectSid = String.Empty
        ' Field initializers already created lists for both back-link members, and these lines
        ' replace them with new empty lists. Either way a new instance starts with two separate,
        ' empty lists.
        Me._delegateBL = New List(Of String)
        Me._publicDelegatesBL = New List(Of String)
        ' A fresh OutOfOffice instance, so OofSettings is not Nothing unless a caller assigns
        ' Nothing later.
        Me._oofSettings = New OutOfOffice
        ' This writes the field directly and bypasses the Timezone setter. A new instance
        ' therefore reports an empty Timezone, not the default zone.
        Me._timezone = String.Empty
        ' Body starts empty, while EventSubject is left as Nothing by this constructor.
        Me._body = String.Empty
        Me._isCloudUser = False
    End Sub

    Private _timezone As String
    ''' <summary>
    ''' The default zone applies only through the setter. Assigning Nothing or "" stores "W. Europe
    ''' Standard Time", which is a Windows time zone ID.
    ''' </summary>
    Public Property Timezone() As String
        Get
            ' Code that needs a zone from a fresh instance has to assign Timezone first, even with
            ' "", to get the default stored.
            Return Me._timezone
        End Get
        Set(ByVal Value As String)
            Me._timezone = Value
            ' The value is stored first and then tested, so the default replaces it inside the
            ' field. Worked example: assigning "UTC" keeps "UTC", while assigning " " keeps the
            ' single space, because IsNullOrEmpty does not count whitespace as empty.
            If String.IsNullOrEmpty(Me._timezone) Then Me._timezone = "W. Europe Standard Time"
        End Set
    End Property

    Private _sAMAccountName As String
    Public Property sAMAccountName() As String
        Get
            Return Me._sAMAccountName
        End Get
        Set(ByVal Value As String)
            ' This does not touch Login or Mail, even though the constructor gave all three the
            ' same value.
            Me._sAMAccountName = Value
        End Set
    End Property

    Private _firstchargivenname As String
    ''' <summary>
    ''' Nothing in this class derives this from givenName. It holds only what a caller assigns and
    ''' starts as an empty string.
    ''' </summary>
    Public Property firstchargivenname() As String
        Get
            Return Me._firstchargivenname
        End Get
        Set(ByVal Value As String)
            Me._firstchargivenname = Value
        End Set
    End Property

    Private _msExchAssistantName As String
    Public Property msExchAssistantName() As String
        Get
            Return Me._msExchAssistantName
        End Get
        Set(ByVal Value As String)
            Me._msExchAssistantName = Value
        End Set
    End Property

    Private _middleName As String
    Public Property middleName() As String
        Get
            Return Me._middleName
        End Get
        Set(ByVal Value As String)
            Me._middleName = Value
        End Set
    End Property

    Private _division As String
    Public Property division() As String
        Get
            Return Me._division
        End Get
        Set(ByVal Value As String)
            Me._division = Value
        End Set
    End Property

    Private _C As String
    Public Property C() As String
        Get
            Return Me._C
        End Get
        Set(ByVal Value As String)
            Me._C = Value
        End Set
    End Property

    ''' <summary>
    ''' The constructor never assigns this field, so a new instance returns Nothing here, not "".
    ''' Test it with String.IsNullOrEmpty before calling string methods on it.
    ''' </summary>
    Private _departmentNumber As String
    Public Property departmentNumber() As String
        Get
            Return Me._departmentNumber
        End Get
        Set(ByVal Value As String)
            Me._departmentNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Like departmentNumber, this is never set by the constructor and reads as Nothing until
    ''' assigned.
    ''' </summary>
    Private _msExchHomeServerName As String
    Public Property msExchHomeServerName() As String
        Get
            Return Me._msExchHomeServerName
        End Get
        Set(ByVal Value As String)
            Me._msExchHomeServerName = Value
        End Set
    End Property

    ''' <summary>
    ''' Not assigned by the constructor, so it is Nothing until a caller sets it.
    ''' </summary>
    Private _destinationIndicator As String
    Public Property destinationIndicator() As String
        Get
            Return Me._destinationIndicator
        End Get
        Set(ByVal Value As String)
            Me._destinationIndicator = Value
        End Set
    End Property

    ''' <summary>
    ''' Not assigned by the constructor, so it is Nothing until a caller sets it.
    ''' </summary>
    Private _employeeType As String
    Public Property employeeType() As String
        Get
            Return Me._employeeType
        End Get
        Set(ByVal Value As String)
            Me._employeeType = Value
        End Set
    End Property

    ''' <summary>
    ''' The field initializer and the constructor both set this to False.
    ''' </summary>
    Private _isCloudUser As Boolean = False
    Public Property IsCloudUser() As Boolean
        Get
            Return Me._isCloudUser
        End Get
        Set(ByVal Value As Boolean)
            Me._isCloudUser = Value
        End Set
    End Property

    ''' <summary>
    ''' The constructor does not touch this, so it stays False until assigned.
    ''' </summary>
    Private _hasLicense As Boolean = False
    ''' <summary>
    ''' Nothing here links this flag to IsCloudUser. Each changes only through its own setter.
    ''' </summary>
    Public Property HasLicense() As Boolean
        Get
            Return Me._hasLicense
        End Get
        Set(ByVal Value As Boolean)
            Me._hasLicense = Value
        End Set
    End Property

    ''' <summary>
    ''' The initializer and the constructor both create empty lists. Only an explicit assignment can
    ''' make this Nothing.
    ''' </summary>
    Private _delegateBL As List(Of String) = New List(Of String)
    ''' <summary>
    ''' The getter hands out the stored list itself, so a caller that adds entries to the returned
    ''' list changes this instance. The setter keeps the reference it is given, so two users given
    ''' one list share every later change.
    ''' </summary>
    Public Property delegateBL() As List(Of String)
        Get
            Return Me._delegateBL
        End Get
        Set(ByVal Value As List(Of String))
            Me._delegateBL = Value
        End Set
    End Property

    Private _publicDelegatesBL As List(Of String) = New List(Of String)
    ''' <summary>
    ''' This follows the same sharing rule as delegateBL. The setter also accepts Nothing, and every
    ''' later read then returns Nothing instead of the starting empty list.
    ''' </summary>
    Public Property publicDelegatesBL() As List(Of String)
        Get
            Return Me._publicDelegatesBL
        End Get
        Set(ByVal Value As List(Of String))
            Me._publicDelegatesBL = Value
        End Set
    End Property

    Private _oofSettings As OutOfOffice
    ''' <summary>
    ''' The getter returns the stored OutOfOffice object itself, so changes made through the
    ''' returned object change this user's settings directly.
    ''' </summary>
    Public Property OofSettings() As OutOfOffice
        Get
            Return Me._oofSettings
        End Get
        Set(ByVal Value As OutOfOffice)
            Me._oofSettings = Value
        End Set
    End Property

    ''' <summary>
    ''' This is separate from publicDelegatesBL and has no initializer, so it is Nothing until
    ''' assigned.
    ''' </summary>
    Private _publicDelegates As List(Of String)
    Public Property PublicDelegates() As List(Of String)
        Get
            ' A For Each over this property on an instance where it was never set throws
            ' NullReferenceException. Check it for Nothing first.
            Return _publicDelegates
        End Get
        Set(ByVal Value As List(Of String))
            _publicDelegates = Value
        End Set
    End Property

    Private _objectSid As String
    Public Property ObjectSid() As String
        Get
            Return Me._objectSid
        End Get
        Set(ByVal Value As String)
            Me._objectSid = Value
        End Set
    End Property

    Private _ExchangeID As String
    Public Property ExchangeID() As String
        Get
            Return Me._ExchangeID
        End Get
        Set(ByVal Value As String)
            Me._ExchangeID = Value
        End Set
    End Property

    Private _givenname As String
    Public Property givenName() As String
        Get
            Return Me._givenname
        End Get
        Set(ByVal Value As String)
            Me._givenname = Value
        End Set
    End Property

    Private _sn As String
    Public Property sn() As String
        Get
            Return Me._sn
        End Get
        Set(ByVal Value As String)
            Me._sn = Value
        End Set
    End Property

    Private _initials As String
    Public Property initials() As String
        Get
            Return Me._initials
        End Get
        Set(ByVal Value As String)
            Me._initials = Value
        End Set
    End Property

    Private _login As String
    Public Property Login() As String
        Get
            Return Me._login
        End Get
        Set(ByVal Value As String)
            Me._login = Value
        End Set
    End Property

    Private _mail As String
    Public Property Mail() As String
        Get
            Return Me._mail
        End Get
        Set(ByVal Value As String)
            ' Assigning Mail changes what GetHashCode returns. An instance already used as a key
            ' in a Dictionary or HashSet cannot be found there after this. Remove it, change Mail,
            ' then add it again.
            Me._mail = Value
        End Set
    End Property

    Private _mailnick As String
    Public Property MailNickName() As String
        Get
            Return Me._mailnick
        End Get
        Set(ByVal Value As String)
            Me._mailnick = Value
        End Set
    End Property

    Private _displayName As String
    Public Property DisplayName() As String
        Get
            Return Me._displayName
        End Get
        Set(ByVal Value As String)
            ' ToString returns this field, so any code that formats the object as text shows this
            ' value. Setting only OurDisplayName leaves that text empty.
            Me._displayName = Value
        End Set
    End Property

    Private _OurDisplayName As String
    Public Property OurDisplayName() As String
        Get
            Return Me._OurDisplayName
        End Get
        Set(ByVal Value As String)
            ' Kept apart from DisplayName. Nothing in this class builds it from givenName, sn or
            ' DisplayName.
            Me._OurDisplayName = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list from the constructor.
    ''' </summary>
    Private _memberOf As List(Of String)
    Public Property MemberOf() As List(Of String)
        Get
            ' This returns the live list, not a copy, so adding or removing groups through it
            ' changes this instance.
            Return Me._memberOf
        End Get
        Set(ByVal Value As List(Of String))
            Me._memberOf = Value
        End Set
    End Property

    Private _distinguishedName As String
    Public Property DistinguishedName() As String
        Get
            Return Me._distinguishedName
        End Get
        Set(ByVal Value As String)
            Me._distinguishedName = Value
        End Set
    End Property

    Private _altRecipient As String
    Public Property AltRecipient() As String
        Get
            Return Me._altRecipient
        End Get
        Set(ByVal Value As String)
            ' The AltRecipient and alt members are independent fields. Setting AltRecipient does
            ' not fill AltRecipientmail or the other alt values, which stay empty until each is
            ' assigned; altDepartment stays Nothing.
            Me._altRecipient = Value
        End Set
    End Property

    ''' <summary>
    ''' Stays False until assigned; the constructor does not set it.
    ''' </summary>
    Private _HideFromAddressLists As Boolean
    Public Property HideFromAddressLists() As Boolean
        Get
            Return Me._HideFromAddressLists
        End Get
        Set(ByVal Value As Boolean)
            Me._HideFromAddressLists = Value
        End Set
    End Property

    Private _deliverAndRedirect As Boolean
    ''' <summary>
    ''' The constructor never assigns this, so it is False until set. No code here ties it to
    ''' AltRecipient being filled.
    ''' </summary>
    Public Property DeliverAndRedirect() As Boolean
        Get
            Return Me._deliverAndRedirect
        End Get
        Set(ByVal Value As Boolean)
            Me._deliverAndRedirect = Value
        End Set
    End Property

    Private _fwdInfoOnly As Boolean
    Public Property fwdInfoOnly() As Boolean
        Get
            Return Me._fwdInfoOnly
        End Get
        Set(ByVal Value As Boolean)
            Me._fwdInfoOnly = Value
        End Set
    End Property

    ''' <summary>
    ''' oofFrom and oofTo start as empty strings, while oofTimeFrom and oofTimeTo start as Nothing.
    ''' Code that reads the time pair must allow for Nothing.
    ''' </summary>
    Private _oofFrom As String
    Public Property oofFrom() As String
        Get
            Return Me._oofFrom
        End Get
        Set(ByVal Value As String)
            ' The value is stored as text exactly as given. Nothing checks its format or compares
            ' it with oofTo, so an end earlier than the start is kept as is.
            Me._oofFrom = Value
        End Set
    End Property

    Private _oofTo As String
    Public Property oofTo() As String
        Get
            Return Me._oofTo
        End Get
        Set(ByVal Value As String)
            Me._oofTo = Value
        End Set
    End Property

    Private _oofTimeFrom As String
    Public Property oofTimeFrom() As String
        Get
            Return Me._oofTimeFrom
        End Get
        Set(ByVal Value As String)
            Me._oofTimeFrom = Value
        End Set
    End Property

    Private _oofTimeTo As String
    Public Property oofTimeTo() As String
        Get
            Return Me._oofTimeTo
        End Get
        Set(ByVal Value As String)
            Me._oofTimeTo = Value
        End Set
    End Property

    Private _oofAt As String
    Public Property oofAt() As String
        Get
            Return Me._oofAt
        End Get
        Set(ByVal Value As String)
            ' Like oofBack, this starts as an empty string and is stored without any parsing.
            Me._oofAt = Value
        End Set
    End Property

    Private _oofBack As String
    Public Property oofBack() As String
        Get
            Return Me._oofBack
        End Get
        Set(ByVal Value As String)
            Me._oofBack = Value
        End Set
    End Property

    Private _altRecipientmail As String
    Public Property AltRecipientmail() As String
        Get
            Return Me._altRecipientmail
        End Get
        Set(ByVal Value As String)
            Me._altRecipientmail = Value
        End Set
    End Property

    Private _altRecipienttelephoneNumber As String
    Public Property AltRecipienttelephoneNumber() As String
        Get
            Return Me._altRecipienttelephoneNumber
        End Get
        Set(ByVal Value As String)
            Me._altRecipienttelephoneNumber = Value
        End Set
    End Property

    Private _altRecipientmobile As String
    Public Property AltRecipientMobile() As String
        Get
            Return Me._altRecipientmobile
        End Get
        Set(ByVal Value As String)
            Me._altRecipientmobile = Value
        End Set
    End Property

    Private _altRecipientfacsimileTelephoneNumber As String
    Public Property AltRecipientfacsimileTelephoneNumber() As String
        Get
            Return Me._altRecipientfacsimileTelephoneNumber
        End Get
        Set(ByVal Value As String)
            Me._altRecipientfacsimileTelephoneNumber = Value
        End Set
    End Property

    Private _AltRecipienthomePhone As String
    Public Property AltRecipienthomePhone() As String
        Get
            Return Me._AltRecipienthomePhone
        End Get
        Set(ByVal Value As String)
            Me._AltRecipienthomePhone = Value
        End Set
    End Property

    Private _altgivenname As String
    Public Property altgivenName() As String
        Get
            Return Me._altgivenname
        End Get
        Set(ByVal Value As String)
            Me._altgivenname = Value
        End Set
    End Property

    Private _body As String
    Public Property Body() As String
        Get
            Return Me._body
        End Get
        Set(ByVal Value As String)
            ' Stored as given, with no length or format check. A new instance holds "", not
            ' Nothing.
            Me._body = Value
        End Set
    End Property

    Private _alttitle As String
    Public Property altTitle() As String
        Get
            Return Me._alttitle
        End Get
        Set(ByVal Value As String)
            Me._alttitle = Value
        End Set
    End Property

    Private _altdisplayname As String
    Public Property altDisplayname() As String
        Get
            Return Me._altdisplayname
        End Get
        Set(ByVal Value As String)
            Me._altdisplayname = Value
        End Set
    End Property

    Private _altPhysicalDeliveryOfficeName As String
    Public Property altPhysicalDeliveryOfficeName() As String
        Get
            Return Me._altPhysicalDeliveryOfficeName
        End Get
        Set(ByVal Value As String)
            Me._altPhysicalDeliveryOfficeName = Value
        End Set
    End Property

    Private _altdepartment As String
    Public Property altDepartment() As String
        Get
            Return Me._altdepartment
        End Get
        Set(ByVal Value As String)
            Me._altdepartment = Value
        End Set
    End Property

    Private _altsn As String
    Public Property altsn() As String
        Get
            Return Me._altsn
        End Get
        Set(ByVal Value As String)
            Me._altsn = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the class's Default property, so user(i) reads altxData, not xData. Valid indexes
    ''' are 0 to 14; anything else throws IndexOutOfRangeException.
    ''' </summary>
    Private _altxData(14) As String
    ''' <summary>
    ''' Worked example: user(2) = "x" writes altxData(2), while CanChangeForwarding("2") still reads
    ''' xData(2) and is unaffected by that write.
    ''' </summary>
    Default Public Property altxData(ByVal i As Integer) As String
        Get
            Return Me._altxData(i)
        End Get
        Set(ByVal Value As String)
            ' Assigning Nothing is accepted, and the slot then no longer holds the "" the
            ' constructor put there.
            Me._altxData(i) = Value
        End Set
    End Property

    ''' <summary>
    ''' The argument is an index into xData given as text. Nothing or "" returns True without
    ''' reading xData. Otherwise the slot is compared with "x", ignoring case: a value of "x" or "X"
    ''' returns False, and any other value returns True.
    ''' </summary>
    Public ReadOnly Property CanChangeForwarding(ByVal xtensionAttribut As String) As Boolean
        Get
            ' The early return comes before CInt, so a missing attribute number never reaches the
            ' conversion.
            If String.IsNullOrEmpty(xtensionAttribut) Then Return True
            ' Worked example: with the argument "3" and xData(3) = "X", the result is False. CInt
            ' throws InvalidCastException on non-numeric text. An index outside 0 to 15 throws
            ' IndexOutOfRangeException.
            Return String.Compare(xData(CInt(xtensionAttribut)), "x", True) <> 0
        End Get
    End Property

    ''' <summary>
    ''' Has 16 slots, 0 to 15. This is one more than altxData, and the constructor loop relies on
    ''' that count.
    ''' </summary>
    Private _xData(15) As String
    ''' <summary>
    ''' This is not the Default property, so it must be named in full, as user.xData(3). Writing
    ''' user(3) reaches altxData.
    ''' </summary>
    Public Property xData(ByVal i As Integer) As String
        Get
            Return Me._xData(i)
        End Get
        Set(ByVal Value As String)
            ' Storing "x" or "X" at index i is what makes CanChangeForwarding return False for the
            ' text form of i.
            Me._xData(i) = Value
        End Set
    End Property

    Private _description As String
    Public Property Description() As String
        Get
            Return Me._description
        End Get
        Set(ByVal Value As String)
            Me._description = Value
        End Set
    End Property

    Private _telephoneNumber As String
    Public Property TelephoneNumber() As String
        Get
            Return Me._telephoneNumber
        End Get
        Set(ByVal Value As String)
            Me._telephoneNumber = Value
        End Set
    End Property

    Private _facsimileTelephoneNumber As String
    Public Property FacsimileTelephoneNumber() As String
        Get
            Return Me._facsimileTelephoneNumber
        End Get
        Set(ByVal Value As String)
            Me._facsimileTelephoneNumber = Value
        End Set
    End Property

    Private _PhysicalDeliveryOfficeName As String
    Public Property PhysicalDeliveryOfficeName() As String
        Get
            Return Me._PhysicalDeliveryOfficeName
        End Get
        Set(ByVal Value As String)
            Me._PhysicalDeliveryOfficeName = Value
        End Set
    End Property

    Private _otherTelephone As String
    Public Property otherTelephone() As String
        Get
            Return Me._otherTelephone
        End Get
        Set(ByVal Value As String)
            Me._otherTelephone = Value
        End Set
    End Property

    Private _wWWHomepage As String
    Public Property wWWHomepage() As String
        Get
            Return Me._wWWHomepage
        End Get
        Set(ByVal Value As String)
            Me._wWWHomepage = Value
        End Set
    End Property

    Private _url As String
    Public Property url() As String
        Get
            Return Me._url
        End Get
        Set(ByVal Value As String)
            Me._url = Value
        End Set
    End Property

    Private _streetAdress As String
    Public Property streetAdress() As String
        Get
            Return Me._streetAdress
        End Get
        Set(ByVal Value As String)
            Me._streetAdress = Value
        End Set
    End Property

    Private _postOfficeBox As String
    Public Property postOfficeBox() As String
        Get
            Return Me._postOfficeBox
        End Get
        Set(ByVal Value As String)
            Me._postOfficeBox = Value
        End Set
    End Property

    Private _l As String
    Public Property l() As String
        Get
            Return Me._l
        End Get
        Set(ByVal Value As String)
            Me._l = Value
        End Set
    End Property

    Private _st As String
    Public Property st() As String
        Get
            Return Me._st
        End Get
        Set(ByVal Value As String)
            Me._st = Value
        End Set
    End Property

    Private _postalCode As String
    Public Property postalCode() As String
        Get
            Return Me._postalCode
        End Get
        Set(ByVal Value As String)
            Me._postalCode = Value
        End Set
    End Property

    Private _CO As String
    Public Property CO() As String
        Get
            Return Me._CO
        End Get
        Set(ByVal Value As String)
            Me._CO = Value
        End Set
    End Property

    Private _UserPrincipalName As String
    Public Property UserPrincipalName() As String
        Get
            Return Me._UserPrincipalName
        End Get
        Set(ByVal Value As String)
            Me._UserPrincipalName = Value
        End Set
    End Property

    Private _personalTitle As String
    Public Property personalTitle() As String
        Get
            Return Me._personalTitle
        End Get
        Set(ByVal Value As String)
            Me._personalTitle = Value
        End Set
    End Property

    Private _personalInfo As String
    Public Property personalInfo() As String
        Get
            Return Me._personalInfo
        End Get
        Set(ByVal Value As String)
            Me._personalInfo = Value
        End Set
    End Property

    Private _EventSubject As String
    Public Property EventSubject() As String
        Get
            Return Me._EventSubject
        End Get
        Set(ByVal Value As String)
            Me._EventSubject = Value
        End Set
    End Property

    Private _extensionName As String
    Public Property extensionName() As String
        Get
            Return Me._extensionName
        End Get
        Set(ByVal Value As String)
            Me._extensionName = Value
        End Set
    End Property

    ''' <summary>
    ''' A public field holding its own array. Nothing in this class fills it from info, and it is
    ''' Nothing until assigned.
    ''' </summary>
    Public InfoArr() As String
    Private _info As String
    Public Property info() As String
        Get
            Return Me._info
        End Get
        Set(ByVal Value As String)
            Me._info = Value
        End Set
    End Property

    Private _title As String
    Public Property title() As String
        Get
            Return Me._title
        End Get
        Set(ByVal Value As String)
            Me._title = Value
        End Set
    End Property

    Private _preferredLanguage As String
    Public Property preferredLanguage() As String
        Get
            Return Me._preferredLanguage
        End Get
        Set(ByVal Value As String)
            Me._preferredLanguage = Value
        End Set
    End Property

    Private _department As String
    Public Property department() As String
        Get
            Return Me._department
        End Get
        Set(ByVal Value As String)
            Me._department = Value
        End Set
    End Property

    Private _company As String
    Public Property company() As String
        Get
            Return Me._company
        End Get
        Set(ByVal Value As String)
            Me._company = Value
        End Set
    End Property

    Private _manager As String
    Public Property manager() As String
        Get
            Return Me._manager
        End Get
        Set(ByVal Value As String)
            Me._manager = Value
        End Set
    End Property

    Private _cn As String
    Public Property cn() As String
        Get
            Return Me._cn
        End Get
        Set(ByVal Value As String)
            Me._cn = Value
        End Set
    End Property

    Private _logonWorkstations As String
    Public Property logonWorkstations() As String
        Get
            Return Me._logonWorkstations
        End Get
        Set(ByVal Value As String)
            Me._logonWorkstations = Value
        End Set
    End Property

    Private _profilePath As String
    Public Property profilePath() As String
        Get
            Return Me._profilePath
        End Get
        Set(ByVal Value As String)
            Me._profilePath = Value
        End Set
    End Property

    Private _scriptPath As String
    Public Property scriptPath() As String
        Get
            Return Me._scriptPath
        End Get
        Set(ByVal Value As String)
            Me._scriptPath = Value
        End Set
    End Property

    Private _homeDirectory As String
    Public Property homeDirectory() As String
        Get
            Return Me._homeDirectory
        End Get
        Set(ByVal Value As String)
            Me._homeDirectory = Value
        End Set
    End Property

    Private _homeDrive As String
    Public Property homeDrive() As String
        Get
            Return Me._homeDrive
        End Get
        Set(ByVal Value As String)
            Me._homeDrive = Value
        End Set
    End Property

    Private _homePhone As String
    Public Property homePhone() As String
        Get
            Return Me._homePhone
        End Get
        Set(ByVal Value As String)
            Me._homePhone = Value
        End Set
    End Property

    Private _otherHomePhone As String
    Public Property otherHomePhone() As String
        Get
            Return Me._otherHomePhone
        End Get
        Set(ByVal Value As String)
            Me._otherHomePhone = Value
        End Set
    End Property

    Private _pager As String
    Public Property pager() As String
        Get
            Return Me._pager
        End Get
        Set(ByVal Value As String)
            Me._pager = Value
        End Set
    End Property

    Private _otherPager As String
    Public Property otherPager() As String
        Get
            Return Me._otherPager
        End Get
        Set(ByVal Value As String)
            Me._otherPager = Value
        End Set
    End Property

    Private _mobile As String
    Public Property mobile() As String
        Get
            Return Me._mobile
        End Get
        Set(ByVal Value As String)
            Me._mobile = Value
        End Set
    End Property

    Private _otherMobile As String
    Public Property otherMobile() As String
        Get
            Return Me._otherMobile
        End Get
        Set(ByVal Value As String)
            Me._otherMobile = Value
        End Set
    End Property

    Private _otherFacsimileTelephoneNumber As String
    Public Property otherFacsimileTelephoneNumber() As String
        Get
            Return Me._otherFacsimileTelephoneNumber
        End Get
        Set(ByVal Value As String)
            Me._otherFacsimileTelephoneNumber = Value
        End Set
    End Property

    Private _ipPhone As String
    Public Property ipPhone() As String
        Get
            Return Me._ipPhone
        End Get
        Set(ByVal Value As String)
            Me._ipPhone = Value
        End Set
    End Property

    Private _otherIpPhone As String
    Public Property otherIpPhone() As String
        Get
            Return Me._otherIpPhone
        End Get
        Set(ByVal Value As String)
            Me._otherIpPhone = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns DisplayName, not OurDisplayName. A new instance returns an empty string until
    ''' DisplayName is set.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' If a caller set DisplayName to Nothing, this returns Nothing. VB's & operator treats
        ' that as "" when concatenating.
        Return Me._displayName
    End Function

    ''' <summary>
    ''' Two instances are equal when their Mail values match; every other member is ignored. VB
    ''' string equality treats Nothing and "" as equal. Case sensitivity follows the project's
    ''' Option Compare setting.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' TypeOf accepts subclass instances too, so a subclass object with the same Mail compares
        ' equal to an OofUser.
        If obj Is Nothing OrElse Not TypeOf obj Is OofUser Then
            Return False
        End If

        Dim ou As OofUser = DirectCast(obj, OofUser)
        ' Worked example: Mail values "a@b" and "A@B" are unequal under Option Compare Binary and
        ' equal under Option Compare Text.
        Return _mail = ou.Mail
    End Function

    ''' <summary>
    ''' The hash code comes from Mail, with Nothing treated as "" and case ignored, so it agrees
    ''' with Equals under either Option Compare setting. Hash-based collections such as Dictionary,
    ''' HashSet or Distinct match two distinct instances with the same Mail.
    ''' List.Contains, IndexOf and Remove go through Equals and do match them.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        ' If maps Nothing to "", matching Equals, which treats Nothing and "" alike. Ignoring case
        ' means "A@B" and "a@b" always share a hash; that stays consistent when Equals is
        ' case-sensitive, because equal hashes do not require equal objects. The hash depends on
        ' the current culture, so keep it only in memory.
        Return System.StringComparer.CurrentCultureIgnoreCase.GetHashCode(If(Me._mail, String.Empty))
    End Function

    ''' <summary>
    ''' whenCreated and whenChanged are DateTime, not Nullable. They hold DateTime.MinValue until
    ''' assigned, and the constructor does not set them.
    ''' </summary>
    Private _whenCreated As DateTime
    Public Property whenCreated() As DateTime
        Get
            Return _whenCreated
        End Get
        Set(ByVal value As DateTime)
            _whenCreated = value
        End Set
    End Property

    Private _whenChanged As DateTime
    Public Property whenChanged() As DateTime
        Get
            ' The parentheses do not change the result; this returns the stored value,
            ' DateTime.MinValue until assigned.
            Return (_whenChanged)
        End Get
        Set(ByVal value As DateTime)
            _whenChanged = value
        End Set
    End Property
End Class
