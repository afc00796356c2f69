Option Strict Off
Option Explicit On

Imports NLog

''' <summary>
''' Holds the start-up switches as settings. Every field keeps its initializer default until
''' CheckCommandlineParameter or a property setter changes it. Almost every switch can only turn a
''' flag on, so a later argument cannot undo an earlier one.
''' </summary>
Public Class clsParam

    ''' <summary>
    ''' Used only by the /server: branch, which logs the stored value at Debug level under the
    ''' logger name "clsParam".
    ''' </summary>
    Private Log As Logger = LogManager.GetLogger("clsParam")
    ''' <summary>
    ''' Has no initializer, so it starts False like any Boolean. Only /debug or the DebugMode setter
    ''' makes it True.
    ''' </summary>
    Private _debugMode As Boolean
    ''' <summary>
    ''' Defaults to True. No switch in CheckCommandlineParameter changes it; only the property
    ''' setter can.
    ''' </summary>
    Private _bnViewShowFwdPnl As Boolean = True
    ''' <summary>
    ''' Of the two standard texts, only the OL one can be replaced from the command line, through
    ''' /oofforwardornotol:. This one keeps its initializer unless the setter is called.
    ''' </summary>
    Private _str_isMailForwardStandard As String = "nicht"
    ''' <summary>
    ''' Replaced by whatever follows "/oofforwardornotol:" in an argument, with that argument's own
    ''' casing kept. A bare "/oofforwardornotol:" leaves it as an empty string rather than "not".
    ''' </summary>
    Private _str_isMailForwardStandardOL As String = "not"
    ''' <summary>
    ''' No switch fills these two; they stay empty until their property setters are used.
    ''' </summary>
    Private _str_isMailForward As String = String.Empty
    Private _str_isMailForwardOL As String = String.Empty
    ''' <summary>
    ''' Set True by /dfp.
    ''' </summary>
    Private _disableForwardPanel As Boolean = False
    ''' <summary>
    ''' Set True by /dfs.
    ''' </summary>
    Private _disableFullDayAppointmentCheckfield As Boolean = False
    ''' <summary>
    ''' Set True by /cio.
    ''' </summary>
    Private _checkInfoOnlyAndDisable As Boolean = False
    ''' <summary>
    ''' Set True by /cip.
    ''' </summary>
    Private _checkInfoPreSelect As Boolean = False
    ''' <summary>
    ''' No switch sets this flag, so it stays False unless the CheckHopsCount setter is called.
    ''' </summary>
    Private _checkHopsCount As Boolean = False
    ''' <summary>
    ''' Set True by /uio. It is stored apart from the /cio flag, so giving both switches leaves both
    ''' True; the parser does not choose between them.
    ''' </summary>
    Private _unCheckInfoOnlyAndDisable As Boolean = False
    ''' <summary>
    ''' Set True by /cso.
    ''' </summary>
    Private _checkScheduledMessage As Boolean = False
    ''' <summary>
    ''' Set True by /adt.
    ''' </summary>
    Private _allowDateTemplateParam As Boolean = False
    ''' <summary>
    ''' Set True by /uso. Like the /cio and /uio pair, /cso and /uso can both end up True.
    ''' </summary>
    Private _unCheckScheduledMessage As Boolean = False
    ''' <summary>
    ''' Set True by /cmr.
    ''' </summary>
    Private _checkMessageToRecipientTooAndDisable As Boolean = False
    ''' <summary>
    ''' No switch sets this flag; only its property setter can change it.
    ''' </summary>
    Private _preselectMessageToRecipientTooAndDisable As Boolean = False
    ''' <summary>
    ''' Set True by /umr and also as a side effect of /deleteforwarduser. It can end up True
    ''' together with the /cmr flag.
    ''' </summary>
    Private _unCheckMessageToRecipientTooAndDisable As Boolean = False
    ''' <summary>
    ''' Set True by /redirect.
    ''' </summary>
    Private _RedirectInsteadOfForward As Boolean = False
    ''' <summary>
    ''' Starts True and is the only flag a switch turns off, through /notempdate.
    ''' </summary>
    Private _tempDatesAllowed As Boolean = True
    ''' <summary>
    ''' No switch sets this flag; only the ForwardView1 setter changes it.
    ''' </summary>
    Private _forwardView1 As Boolean = False
    ''' <summary>
    ''' Set True by /dcd.
    ''' </summary>
    Private _disableCategoryDropdown As Boolean = False
    Private _setSendAutomaticReply As Boolean = False
    ''' <summary>
    ''' Set True by /nosar. It is kept apart from the /sar flag, so both can be True after parsing.
    ''' </summary>
    Private _setNoSendAutomaticReply As Boolean = False
    ''' <summary>
    ''' Set True by /sjr.
    ''' </summary>
    Private _setSendJustToRecipient As Boolean = False
    ''' <summary>
    ''' Set True by /sta. It is stored separately from the /sjr flag, and the two are not reconciled
    ''' here.
    ''' </summary>
    Private _setSendtoall As Boolean = False
    ''' <summary>
    ''' Set True by /sendtoorccme. It is independent of the flag below, which /senttome and
    ''' /sendtome set.
    ''' </summary>
    Private _sentToOrCcMe As Boolean = False
    Private _sentToMe As Boolean = False
    ''' <summary>
    ''' Set True by /deleteforwarduser, which also sets the /umr flag.
    ''' </summary>
    Private _deleteForwardUser As Boolean = False
    ''' <summary>
    ''' Set True by /tls12.
    ''' </summary>
    Private _useTLS12 As Boolean = False
    ''' <summary>
    ''' Set True by /ignoreprivate.
    ''' </summary>
    Private _ignorePrivate As Boolean = False
    ''' <summary>
    ''' No switch fills this string; it stays empty unless the ContainsSenderStrings setter is used.
    ''' </summary>
    Private _containsSenderStrings As String = String.Empty
    ''' <summary>
    ''' No switch sets this flag; only its property setter changes it.
    ''' </summary>
    Private _readPublicDelegatesBL As Boolean = False
    ''' <summary>
    ''' Set True by /ignoremeetingrequest.
    ''' </summary>
    Private _ignoreMeetingRequest As Boolean = False
    ''' <summary>
    ''' Set True by /dtz.
    ''' </summary>
    Private _disableTimezone As Boolean = False
    ''' <summary>
    ''' Set True by /htz.
    ''' </summary>
    Private _hideTimezone As Boolean = False
    ''' <summary>
    ''' Set True by /iev.
    ''' </summary>
    Private _ignoreExchangeVisibility As Boolean = False
    ''' <summary>
    ''' Set True by /oofstate.
    ''' </summary>
    Private _saveOOFState As Boolean = False
    ''' <summary>
    ''' Holds the text cut from a /server: argument with its original casing. It stays empty when no
    ''' such argument is given.
    ''' </summary>
    Private _otherServer As String = String.Empty
    ''' <summary>
    ''' Set True by /fwr.
    ''' </summary>
    Private _globalForwardRequired As Boolean = False

    ''' <summary>
    ''' Has no access modifier, and a property in a class without one is Public in Visual Basic.
    ''' </summary>
    Property DebugMode() As Boolean
        Get
            Return _debugMode
        End Get
        Set(ByVal Value As Boolean)
            _debugMode = Value
        End Set
    End Property


    Public Property bnViewShowFwdPnl() As Boolean
        Get
            Return _bnViewShowFwdPnl
        End Get
        Set(ByVal value As Boolean)
            _bnViewShowFwdPnl = value
        End Set
    End Property

    Public Property str_isMailForwardStandard() As String
        Get
            Return _str_isMailForwardStandard
        End Get
        Set(ByVal value As String)
            _str_isMailForwardStandard = value
        End Set
    End Property

    Public Property str_isMailForwardStandardOL() As String
        Get
            Return _str_isMailForwardStandardOL
        End Get
        Set(ByVal value As String)
            _str_isMailForwardStandardOL = value
        End Set
    End Property

    Public Property str_isMailForward() As String
        Get
            Return _str_isMailForward
        End Get
        Set(ByVal value As String)
            _str_isMailForward = value
        End Set
    End Property

    Public Property str_isMailForwardOL() As String
        Get
            Return _str_isMailForwardOL
        End Get
        Set(ByVal value As String)
            _str_isMailForwardOL = value
        End Set
    End Property

    Public Property DisableForwardPanel() As Boolean
        Get
            Return _disableForwardPanel
        End Get
        Set(ByVal value As Boolean)
            _disableForwardPanel = value
        End Set
    End Property

    Public Property DisableFullDayAppointmentCheckfield() As Boolean
        Get
            Return _disableFullDayAppointmentCheckfield
        End Get
        Set(ByVal value As Boolean)
            _disableFullDayAppointmentCheckfield = value
        End Set
    End Property

    Public Property CheckInfoOnlyAndDisable() As Boolean
        Get
            Return _checkInfoOnlyAndDisable
        End Get
        Set(ByVal value As Boolean)
            _checkInfoOnlyAndDisable = value
        End Set
    End Property

    Public Property CheckInfoPreSelect() As Boolean
        Get
            Return _checkInfoPreSelect
        End Get
        Set(ByVal value As Boolean)
            _checkInfoPreSelect = value
        End Set
    End Property

    Public Property CheckHopsCount() As Boolean
        Get
            Return _checkHopsCount
        End Get
        Set(ByVal value As Boolean)
            _checkHopsCount = value
        End Set
    End Property

    Public Property UnCheckInfoOnlyAndDisable() As Boolean
        Get
            Return _unCheckInfoOnlyAndDisable
        End Get
        Set(ByVal value As Boolean)
            _unCheckInfoOnlyAndDisable = value
        End Set
    End Property

    Public Property CheckScheduledMessage() As Boolean
        Get
            Return _checkScheduledMessage
        End Get
        Set(ByVal value As Boolean)
            _checkScheduledMessage = value
        End Set
    End Property

    Public Property AllowDateTemplateParam() As Boolean
        Get
            Return _allowDateTemplateParam
        End Get
        Set(ByVal value As Boolean)
            _allowDateTemplateParam = value
        End Set
    End Property

    Public Property UnCheckScheduledMessage() As Boolean
        Get
            Return _unCheckScheduledMessage
        End Get
        Set(ByVal value As Boolean)
            _unCheckScheduledMessage = value
        End Set
    End Property

    Public Property CheckMessageToRecipientTooAndDisable() As Boolean
        Get
            Return _checkMessageToRecipientTooAndDisable
        End Get
        Set(ByVal value As Boolean)
            _checkMessageToRecipientTooAndDisable = value
        End Set
    End Property

    Public Property PreselectMessageToRecipientTooAndDisable() As Boolean
        Get
            Return _preselectMessageToRecipientTooAndDisable
        End Get
        Set(ByVal value As Boolean)
            _preselectMessageToRecipientTooAndDisable = value
        End Set
    End Property

    Public Property UnCheckMessageToRecipientTooAndDisable() As Boolean
        Get
            Return _unCheckMessageToRecipientTooAndDisable
        End Get
        Set(ByVal value As Boolean)
            _unCheckMessageToRecipientTooAndDisable = value
        End Set
    End Property

    Public Property RedirectInsteadOfForward() As Boolean
        Get
            Return _RedirectInsteadOfForward
        End Get
        Set(ByVal value As Boolean)
            _RedirectInsteadOfForward = value
        End Set
    End Property

    ''' <summary>
    ''' The setter can set this back to True after /notempdate has cleared it, which no switch can
    ''' do.
    ''' </summary>
    Public Property TempDatesAllowed() As Boolean
        Get
            Return _tempDatesAllowed
        End Get
        Set(ByVal value As Boolean)
            _tempDatesAllowed = value
        End Set
    End Property

    Public Property ForwardView1() As Boolean
        Get
            Return _forwardView1
        End Get
        Set(ByVal value As Boolean)
            _forwardView1 = value
        End Set
    End Property

    Public Property DisableCategoryDropdown() As Boolean
        Get
            Return _disableCategoryDropdown
        End Get
        Set(ByVal value As Boolean)
            _disableCategoryDropdown = value
        End Set
    End Property

    Public Property SetSendAutomaticReply() As Boolean
        Get
            Return _setSendAutomaticReply
        End Get
        Set(ByVal value As Boolean)
            _setSendAutomaticReply = value
        End Set
    End Property

    Public Property SetNoSendAutomaticReply() As Boolean
        Get
            Return _setNoSendAutomaticReply
        End Get
        Set(ByVal value As Boolean)
            _setNoSendAutomaticReply = value
        End Set
    End Property

    Public Property SetSendJustToRecipient() As Boolean
        Get
            Return _setSendJustToRecipient
        End Get
        Set(ByVal value As Boolean)
            _setSendJustToRecipient = value
        End Set
    End Property

    Public Property SetSendtoall() As Boolean
        Get
            Return _setSendtoall
        End Get
        Set(ByVal value As Boolean)
            _setSendtoall = value
        End Set
    End Property

    Public Property SentToOrCcMe() As Boolean
        Get
            Return _sentToOrCcMe
        End Get
        Set(ByVal value As Boolean)
            _sentToOrCcMe = value
        End Set
    End Property

    Public Property SentToMe() As Boolean
        Get
            Return _sentToMe
        End Get
        Set(ByVal value As Boolean)
            _sentToMe = value
        End Set
    End Property

    Public Property DeleteForwardUser() As Boolean
        Get
            Return _deleteForwardUser
        End Get
        Set(ByVal value As Boolean)
            _deleteForwardUser = value
        End Set
    End Property

    Public Property UseTLS12() As Boolean
        Get
            Return _useTLS12
        End Get
        Set(ByVal value As Boolean)
            _useTLS12 = value
        End Set
    End Property

    Public Property IgnorePrivate() As Boolean
        Get
            Return _ignorePrivate
        End Get
        Set(ByVal value As Boolean)
            _ignorePrivate = value
        End Set
    End Property

    Public Property ContainsSenderStrings() As String
        Get
            Return _containsSenderStrings
        End Get
        Set(ByVal value As String)
            _containsSenderStrings = value
        End Set
    End Property

    Public Property ReadPublicDelegatesBL() As Boolean
        Get
            Return _readPublicDelegatesBL
        End Get
        Set(ByVal value As Boolean)
            _readPublicDelegatesBL = value
        End Set
    End Property

    Public Property IgnoreMeetingRequest() As Boolean
        Get
            Return _ignoreMeetingRequest
        End Get
        Set(ByVal value As Boolean)
            _ignoreMeetingRequest = value
        End Set
    End Property

    Public Property DisableTimezone() As Boolean
        Get
            Return _disableTimezone
        End Get
        Set(ByVal value As Boolean)
            _disableTimezone = value
        End Set
    End Property

    Public Property HideTimezone() As Boolean
        Get
            Return _hideTimezone
        End Get
        Set(ByVal value As Boolean)
            _hideTimezone = value
        End Set
    End Property

    Public Property IgnoreExchangeVisibility() As Boolean
        Get
            Return _ignoreExchangeVisibility
        End Get
        Set(ByVal value As Boolean)
            _ignoreExchangeVisibility = value
        End Set
    End Property

    Public Property SaveOOFState() As Boolean
        Get
            Return _saveOOFState
        End Get
        Set(ByVal value As Boolean)
            _saveOOFState = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the value as given, with no trimming or checks, unlike the /server: path,
    ''' which at least drops the surrounding whitespace of the argument.
    ''' </summary>
    Public Property OtherServer() As String
        Get
            Return _otherServer
        End Get
        Set(ByVal value As String)
            _otherServer = value
        End Set
    End Property

    Public Property GlobalForwardRequired() As Boolean
        Get
            Return _globalForwardRequired
        End Get
        Set(ByVal value As Boolean)
            _globalForwardRequired = value
        End Set
    End Property


    ''' <summary>
    ''' Reads the switches in s and stores them in the fields. Each argument is trimmed and compared
    ''' in lower case, so "/DEBUG" and " /debug " both count. Empty arguments and unknown switches
    ''' are skipped without error. Argument order only matters for /doems and /noems, where the last
    ''' one wins. The result is always True.
    ''' </summary>
    Public Function CheckCommandlineParameter(ByVal s() As String) As Boolean
        ' sParam keeps the trimmed argument in its original casing. The ToLower copies are used
        ' only for matching, so the values cut from /server: and /oofforwardornotol: keep their
        ' case.
        Dim sParam As String
        ' Used only by the two prefix switches, to hold the 1-based position that InStr returns.
        Dim iPos As Integer
        Dim iCnt As Integer

        ' s.Length throws if s is Nothing. An empty array skips the loop and leaves every field at
        ' its current value.
        For iCnt = 0 To s.Length - 1
            ' An element that is Nothing throws here at Trim, before the emptiness test below can
            ' skip it.
            sParam = s(iCnt).Trim()

            ' An argument of only spaces becomes empty after Trim and is passed over like a truly
            ' empty one.
            If Not String.IsNullOrEmpty(sParam) Then
                ' The first argument is skipped when it ends in .exe, as the program path does in
                ' an Environment.GetCommandLineArgs array. A first argument without that ending is
                ' read as a switch.
                If iCnt = 0 And sParam.ToLower.EndsWith(".exe") Then
                    Continue For
                End If

                ' The two spellings /senttome and /sendtome set the same flag.
                If sParam.ToLower = "/senttome" Then
                    _sentToMe = True
                ElseIf sParam.ToLower = "/ignoreprivate" Then
                    _ignorePrivate = True
                ElseIf sParam.ToLower = "/deleteforwarduser" Then
                    _deleteForwardUser = True
                    _unCheckMessageToRecipientTooAndDisable = True
                ElseIf sParam.ToLower = "/redirect" Then
                    _RedirectInsteadOfForward = True
                ElseIf sParam.ToLower = "/tls12" Then
                    _useTLS12 = True
                ElseIf sParam.ToLower = "/ignoremeetingrequest" Then
                    _ignoreMeetingRequest = True
                ElseIf sParam.ToLower = "/sendtoorccme" Then
                    _sentToOrCcMe = True
                ElseIf sParam.ToLower = "/sendtome" Then
                    _sentToMe = True
                ElseIf sParam.ToLower = "/oofstate" Then
                    _saveOOFState = True
                ElseIf InStr(sParam.ToLower, "/server:") > 0 Then
                    iPos = InStr(sParam.ToLower, "/server:")
                    ' The offset 8 is the length of "/server:". For "/Server:MailHost01", iPos = 1
                    ' and Mid starts at character 9, giving "MailHost01" with its case kept.
                    _otherServer = Mid(sParam, iPos + 8)
                    Log.Debug("OtherServer= " & _otherServer)
                ElseIf sParam.ToLower = "/debug" Then
                    _debugMode = True
                ElseIf InStr(sParam.ToLower, "/oofforwardornotol:") > 0 Then
                    iPos = InStr(sParam.ToLower, "/oofforwardornotol:")
                    ' The offset 19 is the length of "/oofforwardornotol:". For
                    ' "/OOFForwardOrNotOL:never", iPos = 1 and Mid from character 20 yields
                    ' "never". Repeating the switch overwrites the value, so the last one wins.
                    _str_isMailForwardStandardOL = Mid(sParam, iPos + 19)
                ElseIf sParam.ToLower = "/cso" Then
                    _checkScheduledMessage = True
                ElseIf sParam.ToLower = "/adt" Then
                    _allowDateTemplateParam = True
                ElseIf sParam.ToLower = "/uso" Then
                    _unCheckScheduledMessage = True
                ElseIf sParam.ToLower = "/cio" Then
                    _checkInfoOnlyAndDisable = True
                ElseIf sParam.ToLower = "/cip" Then
                    _checkInfoPreSelect = True
                ElseIf sParam.ToLower = "/uio" Then
                    _unCheckInfoOnlyAndDisable = True
                ElseIf sParam.ToLower = "/cmr" Then
                    _checkMessageToRecipientTooAndDisable = True
                ElseIf sParam.ToLower = "/umr" Then
                    _unCheckMessageToRecipientTooAndDisable = True
                ElseIf sParam.ToLower = "/dfp" Then
                    _disableForwardPanel = True
                ElseIf sParam.ToLower = "/dfs" Then
                    _disableFullDayAppointmentCheckfield = True
                ElseIf sParam.ToLower = "/notempdate" Then
                    ' This switch only clears the flag; no switch sets it back to True.
                    _tempDatesAllowed = False
                ElseIf sParam.ToLower = "/fwr" Then
                    _globalForwardRequired = True
                ElseIf sParam.ToLower = "/dcd" Then
                    _disableCategoryDropdown = True
                ElseIf sParam.ToLower = "/sar" Then
                    _setSendAutomaticReply = True
                ElseIf sParam.ToLower = "/nosar" Then
                    _setNoSendAutomaticReply = True
                ElseIf sParam.ToLower = "/sjr" Then
                    _setSendJustToRecipient = True
                ElseIf sParam.ToLower = "/sta" Then
                    _setSendtoall = True
                ElseIf sParam.ToLower = "/dtz" Then
                    _disableTimezone = True
                ElseIf sParam.ToLower = "/htz" Then
                    _hideTimezone = True
                ElseIf sParam.ToLower = "/iev" Then
                    _ignoreExchangeVisibility = True
                ElseIf sParam.ToLower = "/doems" Then
                    ' These two write to gSettings.GlobalSettings rather than to a field of this
                    ' object.
                    gSettings.GlobalSettings.MultiServer = True
                ElseIf sParam.ToLower = "/noems" Then
                    ' When both switches appear, the later one decides. For example, "/doems
                    ' /noems" leaves MultiServer False. When neither appears, this method does not
                    ' touch MultiServer.
                    gSettings.GlobalSettings.MultiServer = False
                End If
            End If
        Next

        ' Callers cannot learn from the result whether any argument was unknown or ignored.
        Return True
    End Function


End Class
