''' <summary>
''' Exposes a set of Boolean and String settings as module-level properties that read and write
''' straight through to gSettings.ClpParams, so any code in the project can use bare names such as
''' DisableForwardPanel. Nothing is cached or copied here: each Get returns the value currently held
''' by gSettings.ClpParams, and each Set writes to it at once. Writes made through these properties
''' and writes made on gSettings.ClpParams directly therefore always show the same value. Because
''' module members are implicitly Shared, there is one such view per process. No property checks
''' gSettings or ClpParams for Nothing, so both must be in place before any of them is read or
''' written. Setters do no validation or conversion, and they do not coordinate related flags.
''' </summary>
Module ModParam

    ''' <summary>
    ''' Reads and writes a live value each time, so a caller that copies it into a local keeps a
    ''' snapshot that later writes to gSettings will not change.
    ''' </summary>
    Public Property bnViewShowFwdPnl As Boolean
        Get
            Return gSettings.ClpParams.bnViewShowFwdPnl
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.bnViewShowFwdPnl = value
        End Set
    End Property

    ''' <summary>
    ''' The String properties pass Nothing, empty or untrimmed text through unchanged, so whoever
    ''' reads them must handle those cases.
    ''' </summary>
    Public Property str_isMailForwardStandard As String
        Get
            Return gSettings.ClpParams.str_isMailForwardStandard
        End Get
        Set(ByVal value As String)
            gSettings.ClpParams.str_isMailForwardStandard = value
        End Set
    End Property

    ''' <summary>
    ''' This and str_isMailForwardOL form a pair with the two plain properties around them; each of
    ''' the four is a separate stored string, and setting one leaves the others as they are.
    ''' </summary>
    Public Property str_isMailForwardStandardOL As String
        Get
            Return gSettings.ClpParams.str_isMailForwardStandardOL
        End Get
        Set(ByVal value As String)
            gSettings.ClpParams.str_isMailForwardStandardOL = value
        End Set
    End Property

    Public Property str_isMailForward As String
        Get
            Return gSettings.ClpParams.str_isMailForward
        End Get
        Set(ByVal value As String)
            gSettings.ClpParams.str_isMailForward = value
        End Set
    End Property

    Public Property str_isMailForwardOL As String
        Get
            Return gSettings.ClpParams.str_isMailForwardOL
        End Get
        Set(ByVal value As String)
            gSettings.ClpParams.str_isMailForwardOL = value
        End Set
    End Property

    ''' <summary>
    ''' A forward-panel Boolean that is kept apart from bnViewShowFwdPnl; the module never derives
    ''' one from the other, so both can be True at the same time.
    ''' </summary>
    Public Property DisableForwardPanel As Boolean
        Get
            Return gSettings.ClpParams.DisableForwardPanel
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.DisableForwardPanel = value
        End Set
    End Property


    ''' <summary>
    ''' Like the other Boolean pass-throughs, the default value is whatever gSettings.ClpParams
    ''' holds before anything is assigned here.
    ''' </summary>
    Public Property DisableFullDayAppointmentCheckfield As Boolean
        Get
            Return gSettings.ClpParams.DisableFullDayAppointmentCheckfield
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.DisableFullDayAppointmentCheckfield = value
        End Set
    End Property

    ''' <summary>
    ''' This property and UnCheckInfoOnlyAndDisable are independent fields, and nothing here stops
    ''' both from being True; any rule about which one wins lives in the code that reads them.
    ''' </summary>
    Public Property CheckInfoOnlyAndDisable As Boolean
        Get
            Return gSettings.ClpParams.CheckInfoOnlyAndDisable
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.CheckInfoOnlyAndDisable = value
        End Set
    End Property

    ''' <summary>
    ''' Separate from the two CheckInfo...AndDisable flags, so turning it on does not change either
    ''' of them.
    ''' </summary>
    Public Property CheckInfoPreSelect As Boolean
        Get
            Return gSettings.ClpParams.CheckInfoPreSelect
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.CheckInfoPreSelect = value
        End Set
    End Property

    Public Property CheckHopsCount As Boolean
        Get
            Return gSettings.ClpParams.CheckHopsCount
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.CheckHopsCount = value
        End Set
    End Property
    Private _checkHopsCount As Boolean = False

    ''' <summary>
    ''' Writing False here does not set CheckInfoOnlyAndDisable to True; each flag is stored
    ''' separately.
    ''' </summary>
    Public Property UnCheckInfoOnlyAndDisable As Boolean
        Get
            Return gSettings.ClpParams.UnCheckInfoOnlyAndDisable
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.UnCheckInfoOnlyAndDisable = value
        End Set
    End Property

    ''' <summary>
    ''' This property and UnCheckScheduledMessage are stored independently, in the same way as the
    ''' CheckInfo pair.
    ''' </summary>
    Public Property CheckScheduledMessage As Boolean
        Get
            Return gSettings.ClpParams.CheckScheduledMessage
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.CheckScheduledMessage = value
        End Set
    End Property

    ''' <summary>
    ''' AllowDateTemplateParam and TempDatesAllowed are two different fields; assigning one leaves
    ''' the other unchanged.
    ''' </summary>
    Public Property AllowDateTemplateParam As Boolean
        Get
            Return gSettings.ClpParams.AllowDateTemplateParam
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.AllowDateTemplateParam = value
        End Set
    End Property

    Public Property UnCheckScheduledMessage As Boolean
        Get
            Return gSettings.ClpParams.UnCheckScheduledMessage
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.UnCheckScheduledMessage = value
        End Set
    End Property

    ''' <summary>
    ''' The Preselect, Check and UnCheck variants of MessageToRecipientToo are three independent
    ''' Booleans, so any combination of them can be stored.
    ''' </summary>
    Public Property PreselectMessageToRecipientTooAndDisable As Boolean
        Get
            Return gSettings.ClpParams.PreselectMessageToRecipientTooAndDisable
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.PreselectMessageToRecipientTooAndDisable = value
        End Set
    End Property

    Public Property CheckMessageToRecipientTooAndDisable As Boolean
        Get
            Return gSettings.ClpParams.CheckMessageToRecipientTooAndDisable
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.CheckMessageToRecipientTooAndDisable = value
        End Set
    End Property

    Public Property UnCheckMessageToRecipientTooAndDisable As Boolean
        Get
            Return gSettings.ClpParams.UnCheckMessageToRecipientTooAndDisable
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.UnCheckMessageToRecipientTooAndDisable = value
        End Set
    End Property

    ''' <summary>
    ''' This only stores the flag; any change between redirecting and forwarding comes from code
    ''' that reads it.
    ''' </summary>
    Public Property RedirectInsteadOfForward As Boolean
        Get
            Return gSettings.ClpParams.RedirectInsteadOfForward
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.RedirectInsteadOfForward = value
        End Set
    End Property

    Public Property TempDatesAllowed As Boolean
        Get
            Return gSettings.ClpParams.TempDatesAllowed
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.TempDatesAllowed = value
        End Set
    End Property


    ''' <summary>
    ''' A single stored Boolean with no other members derived from it.
    ''' </summary>
    Public Property ForwardView1 As Boolean
        Get
            Return gSettings.ClpParams.ForwardView1
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.ForwardView1 = value
        End Set
    End Property

    Public Property DisableCategoryDropdown As Boolean
        Get
            Return gSettings.ClpParams.DisableCategoryDropdown
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.DisableCategoryDropdown = value
        End Set
    End Property

    ''' <summary>
    ''' SetSendAutomaticReply and SetNoSendAutomaticReply are separate fields, so a caller that sets
    ''' one should decide what to do with the other.
    ''' </summary>
    Public Property SetSendAutomaticReply As Boolean
        Get
            Return gSettings.ClpParams.SetSendAutomaticReply
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.SetSendAutomaticReply = value
        End Set
    End Property

    Public Property SetNoSendAutomaticReply As Boolean
        Get
            Return gSettings.ClpParams.SetNoSendAutomaticReply
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.SetNoSendAutomaticReply = value
        End Set
    End Property

    ''' <summary>
    ''' SetSendJustToRecipient and SetSendtoall are stored independently; nothing here keeps them
    ''' mutually exclusive.
    ''' </summary>
    Public Property SetSendJustToRecipient As Boolean
        Get
            Return gSettings.ClpParams.SetSendJustToRecipient
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.SetSendJustToRecipient = value
        End Set
    End Property

    Public Property SetSendtoall As Boolean
        Get
            Return gSettings.ClpParams.SetSendtoall
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.SetSendtoall = value
        End Set
    End Property

    ''' <summary>
    ''' SentToOrCcMe and SentToMe are independent flags; setting one does not imply or clear the
    ''' other.
    ''' </summary>
    Public Property SentToOrCcMe As Boolean
        Get
            Return gSettings.ClpParams.SentToOrCcMe
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.SentToOrCcMe = value
        End Set
    End Property

    Public Property SentToMe As Boolean
        Get
            Return gSettings.ClpParams.SentToMe
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.SentToMe = value
        End Set
    End Property

    Public Property DeleteForwardUser As Boolean
        Get
            Return gSettings.ClpParams.DeleteForwardUser
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.DeleteForwardUser = value
        End Set
    End Property

    ''' <summary>
    ''' Storing True here changes nothing by itself; any effect on connections depends on code that
    ''' reads this value.
    ''' </summary>
    Public Property UseTLS12 As Boolean
        Get
            Return gSettings.ClpParams.UseTLS12
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.UseTLS12 = value
        End Set
    End Property

    Public Property IgnorePrivate As Boolean
        Get
            Return gSettings.ClpParams.IgnorePrivate
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.IgnorePrivate = value
        End Set
    End Property

    ''' <summary>
    ''' Returned exactly as stored; any splitting of the text into separate sender strings is done
    ''' by the code that reads it.
    ''' </summary>
    Public Property ContainsSenderStrings As String
        Get
            Return gSettings.ClpParams.ContainsSenderStrings
        End Get
        Set(ByVal value As String)
            gSettings.ClpParams.ContainsSenderStrings = value
        End Set
    End Property

    Public Property ReadPublicDelegatesBL As Boolean
        Get
            Return gSettings.ClpParams.ReadPublicDelegatesBL
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.ReadPublicDelegatesBL = value
        End Set
    End Property

    Public Property IgnoreMeetingRequest As Boolean
        Get
            Return gSettings.ClpParams.IgnoreMeetingRequest
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.IgnoreMeetingRequest = value
        End Set
    End Property

    ''' <summary>
    ''' DisableTimezone and HideTimezone are separate fields, so hiding does not imply disabling,
    ''' and the reverse is also true.
    ''' </summary>
    Public Property DisableTimezone As Boolean
        Get
            Return gSettings.ClpParams.DisableTimezone
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.DisableTimezone = value
        End Set
    End Property

    Public Property HideTimezone As Boolean
        Get
            Return gSettings.ClpParams.HideTimezone
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.HideTimezone = value
        End Set
    End Property

    Public Property IgnoreExchangeVisibility As Boolean
        Get
            Return gSettings.ClpParams.IgnoreExchangeVisibility
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.IgnoreExchangeVisibility = value
        End Set
    End Property

    ''' <summary>
    ''' Like every member here, this value is kept only in gSettings.ClpParams; whether it is
    ''' persisted depends on how gSettings is saved.
    ''' </summary>
    Public Property SaveOOFState As Boolean
        Get
            Return gSettings.ClpParams.SaveOOFState
        End Get
        Set(ByVal value As Boolean)
            gSettings.ClpParams.SaveOOFState = value
        End Set
    End Property

    ''' <summary>
    ''' An empty or Nothing value is returned as stored, so callers must decide for themselves
    ''' whether a server name was supplied.
    ''' </summary>
    Public Property OtherServer As String
        Get
            Return gSettings.ClpParams.OtherServer
        End Get
        Set(ByVal value As String)
            gSettings.ClpParams.OtherServer = value
        End Set
    End Property


End Module
