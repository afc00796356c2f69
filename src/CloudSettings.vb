' Holds per-application and per-session state for the out-of-office configuration web app. Plain
' instance properties carry settings, tokens and endpoints. Many other properties read and write
' ASP.NET session entries through HttpContext.Current, so they work only inside a request with
' session state. ReadSettings is the main flow: it makes sure a web service object is in the
' session and compares the service's last-modified stamp with LastSettingsDate to skip reads when
' nothing has changed. It then loads the users table, adding an Administrator row when the table
' stays empty, and calls CheckNormalUser to set session flags for the selected user. SolutionMode
' and ForwardRequired are computed from mySettingsOof, ClpParams and the selected user, so those
' must be filled before either is read.
Imports System.Collections.Generic
Imports System.TimeZoneInfo
Imports System.Web
Imports System.Web.Security
Imports Independentsoft.Exchange
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports galnetix.Data.Models

Public Class CloudSettings


    ''' <summary>
    ''' NLog logger named after the class; ReadSettings and CheckNormalUser write their debug and
    ''' error lines through it.
    ''' </summary>
    Dim Log As NLog.Logger = NLog.LogManager.GetLogger("CloudSettings")

    Public myCustomer As Customer

    Private _myServiceServerTimezones As IList(Of TimeZoneDefinition)
    Public Property myServiceServerTimezones() As IList(Of TimeZoneDefinition)
        Get
            Return _myServiceServerTimezones
        End Get
        Set(ByVal value As IList(Of TimeZoneDefinition))
            _myServiceServerTimezones = value
        End Set
    End Property


    Private _ewsServiceServerTimezones As IList(Of TimeZoneDefinition)
    Public Property ewsServiceServerTimezones() As IList(Of TimeZoneDefinition)
        Get
            Return _ewsServiceServerTimezones
        End Get
        Set(ByVal value As IList(Of TimeZoneDefinition))
            _ewsServiceServerTimezones = value
        End Set
    End Property


    Private _tzi As TimeZoneInfo
    Public Property Tzi() As TimeZoneInfo
        Get
            Return _tzi
        End Get
        Set(ByVal value As TimeZoneInfo)
            _tzi = value
        End Set
    End Property


    ''' <summary>
    ''' Starts at -1 and stays there until a caller assigns a value; nothing in this class changes
    ''' it.
    ''' </summary>
    Private _rRequestServerVersion As Integer = (-1)
    Public Property rRequestServerVersion() As Integer
        Get
            Return _rRequestServerVersion
        End Get
        Set(ByVal value As Integer)
            _rRequestServerVersion = value
        End Set
    End Property

    ''' <summary>
    ''' The checks run in a fixed order and the first match wins. INI_NoExchange gives CloudOnly
    ''' even when INI_CloudMode is also set. Otherwise CloudMode gives HybridxInCloud, an empty
    ''' result from encrypting INI_CloudServerUser gives ExchangeEOP, and anything else gives
    ''' HybridxOnPremise. The encryption runs on every read before any check, and mySettingsOof must
    ''' be set or the getter throws NullReferenceException.
    ''' </summary>
    Public ReadOnly Property SolutionMode() As clsSolutionMode.solutionModes
        Get
            Dim sm As clsSolutionMode.solutionModes
            Dim cryp As New CryptEncrypt
            Dim sPassword1 As String = cryp.PassWord_EnCrypt(mySettingsOof.INI_CloudServerUser)
            If mySettingsOof.INI_NoExchange = True Then
                sm = clsSolutionMode.solutionModes.CloudOnly
            ElseIf mySettingsOof.INI_CloudMode = True Then
                sm = clsSolutionMode.solutionModes.HybridxInCloud
            ElseIf String.IsNullOrEmpty(sPassword1) Then
                sm = clsSolutionMode.solutionModes.ExchangeEOP
            Else
                sm = clsSolutionMode.solutionModes.HybridxOnPremise
            End If
            Return sm
        End Get
    End Property


    ''' <summary>
    ''' Converts a Unix timestamp in seconds to a DateTime counted from the epoch; for example 86400
    ''' gives one day after the epoch at midnight. The result has Kind Unspecified, but DateTime
    ''' comparison ignores Kind, so callers compare it directly with UTC times.
    ''' </summary>
    Private Function GetDateTimeFromTimestamp(ByVal timestamp As Double) As DateTime
        Dim returnValue As New DateTime(1970, 1, 1, 0, 0, 0, 0)
        Return returnValue.AddSeconds(timestamp)
    End Function
    ' Returns true if the token string is still valid
    Public Function TokenIsStillValid() As Boolean
        ' token4Oauth must hold a JSON token response rather than a bare token, because expires_on
        ' is read from it as an object property; no stored token counts as invalid.
        If token4Oauth Is Nothing Then Return False

        ' Parsing sits outside the Try, so a string that is not a JSON object throws to the caller
        ' instead of producing False.
        Dim TokenObject As JObject = JsonConvert.DeserializeObject(Of JObject)(token4Oauth)

        Dim accessTokenExpiration As DateTime
        Try
            ' A missing or unconvertible expires_on throws here and is caught below, so the
            ' function falls through to False.
            accessTokenExpiration = GetDateTimeFromTimestamp(TokenObject("expires_on"))

            ' Keeps a five-minute margin: the token counts as valid only if it expires more than
            ' five minutes after the current UTC time. At 12:00 UTC, a token expiring at 12:04
            ' gives False and one expiring at 12:06 gives True.
            Dim tokenExpiresBefore As DateTime = DateAndTime.Now().ToUniversalTime().AddMinutes(5)
            Return tokenExpiresBefore < accessTokenExpiration
        Catch ex As Exception
        End Try
        Return False
    End Function

    ' Returns the expiration time for the access token
    Public Function TokenValidTo(ByVal TokenObject As JObject) As DateTime
        Try
            ' Any failure reading expires_on is swallowed and Nothing is returned, which for
            ' DateTime is DateTime.MinValue, so callers receive that value rather than an
            ' exception.
            Return GetDateTimeFromTimestamp(TokenObject("expires_on"))
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Private _token4Oauth As String
    Public Property token4Oauth() As String
        Get
            Return _token4Oauth
        End Get
        Set
            _token4Oauth = Value
        End Set
    End Property

    Private _tokenOOFmSGraph As String
    Public Property TokenOOFmSGraph() As String
        Get
            Return _tokenOOFmSGraph
        End Get
        Set
            _tokenOOFmSGraph = Value
        End Set
    End Property

    Private _officeEndPoint As String

    Public Property officeEndPoint() As String
        Get
            Return _officeEndPoint
        End Get
        Set(value As String)
            _officeEndPoint = value
        End Set
    End Property


    Private _EoPEndPoint As String
    Public Property EoPEndPoint() As String
        Get
            Return _EoPEndPoint
        End Get
        Set(value As String)
            _EoPEndPoint = value
        End Set
    End Property

    Private _noexchange As Boolean = False
    Public Property NoExchange() As Boolean
        Get
            Return _noexchange
        End Get
        Set(value As Boolean)
            _noexchange = value
        End Set
    End Property

    Private _noActiveDiretory As Boolean = False
    Public Property NoActiveDirectory() As Boolean
        Get
            Return _noActiveDiretory
        End Get
        Set(value As Boolean)
            _noActiveDiretory = value
        End Set
    End Property


#Region "Memory & Object variables"

    Private _GlobalSettings As Settings
    Public Property GlobalSettings() As Settings
        Get
            ' Created on first read, so the getter never returns Nothing; assigning Nothing only
            ' makes the next read create a fresh Settings.
            If _GlobalSettings Is Nothing Then _GlobalSettings = New Settings()
            Return _GlobalSettings
        End Get
        Set(ByVal value As Settings)
            _GlobalSettings = value
        End Set
    End Property


    Public Property cWS() As clsWebService
        Get
            ' Kept in the ASP.NET session under "cWs", so each user session keeps its own web
            ' service object across requests; without a current request or session state this
            ' throws NullReferenceException.
            Return HttpContext.Current.Session("cWs")
        End Get
        Set(ByVal value As clsWebService)
            HttpContext.Current.Session("cWs") = value
        End Set
    End Property

    Public Property cWc() As clsWebService
        Get
            Return HttpContext.Current.Session("cWc")
        End Get
        Set(ByVal value As clsWebService)
            HttpContext.Current.Session("cWc") = value
        End Set
    End Property


    ''' <summary>
    ''' These session-backed getters return Nothing until set; ResetValues clears the GAL and OM
    ''' entries but not SelectedEMailin_OofGalForm.
    ''' </summary>
    Public Property SelectedEMailin_GAL() As String
        Get
            Return HttpContext.Current.Session("SelectedEMailin_GAL")
        End Get
        Set(ByVal value As String)
            HttpContext.Current.Session("SelectedEMailin_GAL") = value
        End Set
    End Property
    Public Property SelectedEMailin_OofGalForm() As String
        Get
            Return HttpContext.Current.Session("SelectedEMailin_OofGalForm")
        End Get
        Set(ByVal value As String)
            HttpContext.Current.Session("SelectedEMailin_OofGalForm") = value
        End Set
    End Property
    Public Property SelectedEMailin_OM() As String
        Get
            Return HttpContext.Current.Session("SelectedEMailin_OM")
        End Get
        Set(ByVal value As String)
            HttpContext.Current.Session("SelectedEMailin_OM") = value
        End Set
    End Property

    Public Property CurrentUser_Appointments() As List(Of UserPropertiesInfo)
        Get
            ' The getter creates the list and stores it back in the session, so callers can add to
            ' the returned list directly and their additions last for the session.
            If HttpContext.Current.Session("CurrentUser_Appointments") Is Nothing Then
                HttpContext.Current.Session("CurrentUser_Appointments") = New List(Of UserPropertiesInfo)
            End If
            Return HttpContext.Current.Session("CurrentUser_Appointments")
        End Get
        Set(ByVal value As List(Of UserPropertiesInfo))
            HttpContext.Current.Session("CurrentUser_Appointments") = value
        End Set
    End Property

    Public Property globalRecurrence() As Independentsoft.Exchange.Recurrence
        Get
            Return HttpContext.Current.Session("globalRecurrence")
        End Get
        Set(ByVal value As Independentsoft.Exchange.Recurrence)
            HttpContext.Current.Session("globalRecurrence") = value
        End Set
    End Property

    Public Property Item() As UserPropertiesInfo
        Get
            Return HttpContext.Current.Session("Item")
        End Get
        Set(ByVal value As UserPropertiesInfo)
            HttpContext.Current.Session("Item") = value
        End Set
    End Property

    Public Property SettingsReadComplete() As Boolean
        Get
            ' Uses the instance field behind mySettingsReadComplete, not the session, so both
            ' property names read and write one flag.
            Return mySettingsReadComplete
        End Get
        Set(ByVal value As Boolean)
            mySettingsReadComplete = value
        End Set
    End Property

    Public Property mySelected_user() As OofUser
        Get
            Return HttpContext.Current.Session("mySelected_user")
        End Get
        Set(ByVal value As OofUser)
            HttpContext.Current.Session("mySelected_user") = value
        End Set
    End Property

    Public Property Save_mySelectedUser() As OofUser
        Get
            Return HttpContext.Current.Session("Save_mySelectedUser")
        End Get
        Set(ByVal value As OofUser)
            HttpContext.Current.Session("Save_mySelectedUser") = value
        End Set
    End Property


    Public Property SelectedItemID() As String
        Get
            Return HttpContext.Current.Session("SelectedItemID")
        End Get
        Set(ByVal value As String)
            HttpContext.Current.Session("SelectedItemID") = value
        End Set
    End Property

    Public Property Action1Done() As Boolean
        Get
            ' An unset session entry is Nothing, which converts to False here; ActionMode likewise
            ' reads an unset entry as Display (0).
            Return HttpContext.Current.Session("Action1Done")
        End Get
        Set(ByVal value As Boolean)
            HttpContext.Current.Session("Action1Done") = value
        End Set
    End Property

    Public Property Action2Done() As Boolean
        Get
            Return HttpContext.Current.Session("Action2Done")
        End Get
        Set(ByVal value As Boolean)
            HttpContext.Current.Session("Action2Done") = value
        End Set
    End Property

    Enum myMode
        Display = 0
        DisplayPreview = 1
        EditData = 2
        NewData = 3
        NewSerieData = 4
        SetData = 5
        SetGroup = 6
    End Enum

    Public Property ActionMode() As myMode
        Get
            Return HttpContext.Current.Session("ActionMode")
        End Get
        Set(ByVal value As myMode)
            HttpContext.Current.Session("ActionMode") = value
        End Set
    End Property

    Public Property XmlFilePath() As String
        Get
            Dim myXmlFilePath As String = String.Empty
            Return HttpContext.Current.Session("XmlFilePath")
        End Get
        Set(ByVal value As String)
            HttpContext.Current.Session("XmlFilePath") = value
        End Set
    End Property

    Public ReadOnly Property ForwardRequired() As Boolean
        Get
            Dim lret As Boolean = False

            Try
                lret = ClpParams.GlobalForwardRequired
                ' Starts from the global ClpParams.GlobalForwardRequired and forces True when the
                ' selected user's extension attribute equals "f", ignoring case; the attribute key
                ' comes from GlobalSettings.xtensionAttribut. A global True is never turned into
                ' False. If there is no selected user or the lookup throws, the exception is
                ' swallowed after lret already holds the global value, so that value is returned.
                If mySelected_user.xData(GlobalSettings.xtensionAttribut).ToLower = "f" Then lret = True
            Catch ex As Exception

            End Try

            Return lret
        End Get
    End Property

    Public Property userCancelledAction() As Boolean
        Get
            ' Writes False into the session on first read, so the Boolean conversion below always
            ' has a stored value.
            If HttpContext.Current.Session("userCancelledAction") Is Nothing Then HttpContext.Current.Session("userCancelledAction") = False
            Return HttpContext.Current.Session("userCancelledAction")
        End Get
        Set(ByVal value As Boolean)
            HttpContext.Current.Session("userCancelledAction") = value
        End Set
    End Property

    Public Property UserLanguage() As String
        Get
            Return HttpContext.Current.Session("UserLanguage")
        End Get
        Set(ByVal value As String)
            HttpContext.Current.Session("UserLanguage") = value
        End Set
    End Property

    Private _lastSettingsCheckedTime As DateTime
    Public Property LastSettingsCheckedTime() As DateTime
        Get
            Return _lastSettingsCheckedTime
        End Get
        Set(ByVal value As DateTime)
            _lastSettingsCheckedTime = value
        End Set
    End Property

    Private _mySettingsReadComplete As Boolean = False
    Public Property mySettingsReadComplete() As Boolean
        Get
            Return _mySettingsReadComplete
        End Get
        Set(ByVal value As Boolean)
            _mySettingsReadComplete = value
        End Set
    End Property

    Private _LastSettingsDate As String = String.Empty
    ''' <summary>
    ''' Holds the service settings stamp from the last full read. ReadSettings compares it with the
    ''' service's current stamp, and an empty value forces a full read.
    ''' </summary>
    Public Property LastSettingsDate() As String
        Get
            Return _LastSettingsDate
        End Get
        Set(ByVal value As String)
            _LastSettingsDate = value
        End Set
    End Property

    Private _ciSignSettings As clsCISignSettings
    Public Property CISignSettings() As clsCISignSettings
        Get
            Return _ciSignSettings
        End Get
        Set(ByVal value As clsCISignSettings)
            _ciSignSettings = value
        End Set
    End Property

    Private _mySettingsOof As clsTorriLorSettings
    Public Property mySettingsOof() As clsTorriLorSettings
        Get
            Return _mySettingsOof
        End Get
        Set(ByVal value As clsTorriLorSettings)
            _mySettingsOof = value
        End Set
    End Property

    Private _OtherServer As String = String.Empty
    Public Property OtherServer() As String
        Get
            Return _OtherServer
        End Get
        Set(ByVal value As String)
            _OtherServer = value
        End Set
    End Property

    Private _adConnected As Boolean = False
    Public Property ADConnected() As Boolean
        Get
            Return _adConnected
        End Get
        Set(ByVal value As Boolean)
            _adConnected = value
        End Set
    End Property


    Private _ReadDelegateBL As Boolean = False
    Public Property ReadDelegateBL() As Boolean
        Get
            Return _ReadDelegateBL
        End Get
        Set(ByVal value As Boolean)
            _ReadDelegateBL = value
        End Set
    End Property


    Private _demoversion As Boolean
    Public Property Demoversion() As Boolean
        Get
            Return _demoversion
        End Get
        Set(value As Boolean)
            _demoversion = value
        End Set
    End Property

    Private _clpParams As clsParam
    Public Property ClpParams() As clsParam
        Get
            ' Created on first read like GlobalSettings, so ForwardRequired can read ClpParams
            ' without a null check.
            If _clpParams Is Nothing Then _clpParams = New clsParam()
            Return _clpParams
        End Get
        Set(ByVal value As clsParam)
            _clpParams = value
        End Set
    End Property
#End Region

#Region "ReadSettings"


    ''' <summary>
    ''' Clears most session entries by assigning Nothing, so their getters go back to defaults:
    ''' False, Display, Nothing, or a new list for CurrentUser_Appointments. Keys not listed, such
    ''' as cWs, cWc, SelectedEMailin_OofGalForm and XmlFilePath, keep their values, and instance
    ''' fields such as LastSettingsDate are not touched.
    ''' </summary>
    Public Sub ResetValues()
        ' property
        HttpContext.Current.Session("SelectedEMailin_GAL") = Nothing
        HttpContext.Current.Session("SelectedEMailin_OM") = Nothing
        HttpContext.Current.Session("CurrentUser_Appointments") = Nothing
        HttpContext.Current.Session("globalRecurrence") = Nothing
        HttpContext.Current.Session("Item") = Nothing
        HttpContext.Current.Session("SettingsReadComplete") = Nothing
        HttpContext.Current.Session("Save_mySelectedUser") = Nothing
        HttpContext.Current.Session("SelectedItemID") = Nothing
        HttpContext.Current.Session("Action1Done") = Nothing
        HttpContext.Current.Session("Action2Done") = Nothing
        HttpContext.Current.Session("ActionMode") = Nothing
        HttpContext.Current.Session("ForwardRequired") = Nothing
        HttpContext.Current.Session("GlobalForwardRequired") = Nothing
        HttpContext.Current.Session("userCancelledAction") = Nothing
        HttpContext.Current.Session("UserLanguage") = Nothing
        HttpContext.Current.Session("mySelected_user") = Nothing
    End Sub


    ''' <summary>
    ''' Returns True when the settings are current, either unchanged since the last read or freshly
    ''' loaded, and False otherwise. Return Nothing in a Boolean function yields False, so an empty
    ''' EWSMail on the global modBase.gSettings instance or a missing context gives False before
    ''' anything is read.
    ''' </summary>
    Public Function ReadSettings(ByVal context As HttpContext) As Boolean

        If String.IsNullOrEmpty(modBase.gSettings.GlobalSettings.EWSMail) Then Return Nothing

        If context Is Nothing Then
            Log.Error("Read Settings: Context is nothing.")
            Return Nothing
        End If

        Dim msg As String
        Dim lSettingsDate As String = String.Empty
        If cWS Is Nothing Then
            cWS = New clsWebService(GlobalSettings, False)
            ' Creating the service object also fetches its current stamp. When LastSettingsDate is
            ' set, the stamp is fetched again below, so the comparison always uses a fresh value.
            lSettingsDate = cWS.Service_Settings_Get_DateLastmodified
        End If
        ' LastSettingsDate holds the stamp from the previous full read. If the service reports the
        ' same string, the read is skipped and True is returned. Any difference, or an empty
        ' LastSettingsDate on the first call, forces the full read below.
        If String.IsNullOrEmpty(LastSettingsDate) Then
            SettingsReadComplete = False
        Else
            lSettingsDate = cWS.Service_Settings_Get_DateLastmodified
            If lSettingsDate = LastSettingsDate Then
                SettingsReadComplete = True
            Else
                SettingsReadComplete = False
            End If
        End If

        If Not SettingsReadComplete Then
            Try
                ' A failed read adds the localized message to ErrorMessages and returns False.
                ' LastSettingsDate is left unchanged, so the next call tries again.
                If Not cWS.Service_Settings_Read() Then
                    msg = clr(UserLanguage).ReturnLngString(clsLanguageStringContainer.LngString.MainSettingsNotFound)
                    ErrorMessages.Add(msg)
                    Return False
                End If

                ' The stamp is recorded only after a successful read, so a later unchanged stamp
                ' lets the whole block be skipped.
                SettingsReadComplete = True
                lSettingsDate = cWS.Service_Settings_Get_DateLastmodified
                LastSettingsDate = lSettingsDate
                GlobalSettings.UsersTable = cWS.Service_UsersTable_Read_All()
                Try
                    ' An empty users table is read again once, through modBase.gSettings, after
                    ' modBase.Delay(1). If it is still empty, a default Administrator entry is
                    ' created on the service and the table is read again, so later user checks
                    ' have at least one entry to match.
                    If modBase.gSettings.GlobalSettings.UsersTable.Count = 0 Then
                        Log.Debug("Main UsersTable: " & modBase.gSettings.GlobalSettings.UsersTable.Count)
                        modBase.Delay(1)
                        modBase.gSettings.GlobalSettings.UsersTable = modBase.gSettings.cWS.Service_UsersTable_Read_All()
                        Log.Debug("Main UsersTable read again: " & modBase.gSettings.GlobalSettings.UsersTable.Count)
                        If GlobalSettings.UsersTable.Count = 0 Then
                            Dim ut = New UsersTableReader
                            ut.Language = "DE"
                            ut.Usr_id = "Administrator"
                            ut.Username = "Administrator"
                            ut.UserAlias = "Administrator"
                            ut.ShowForwardPanel = True
                            ut.ShowOnlyThisGrp = ""
                            GlobalSettings.UsersTable.Add(ut)
                            cWS.Service_UsersTable_Create(GlobalSettings.UsersTable)
                            GlobalSettings.UsersTable = cWS.Service_UsersTable_Read_All()
                        End If
                    End If

                    ' This runs inside the inner Try, so a missing selected user or any other
                    ' failure here is only logged and the read still counts as complete. The
                    ' Boolean result is discarded; only the session flags CheckNormalUser sets
                    ' have an effect.
                    CheckNormalUser(mySelected_user, context)

                Catch ex As Exception
                    Log.Error("gSettings.GlobalSettings.UsersTable.Count: " & ex.Message)
                End Try

                _lastSettingsCheckedTime = DateAndTime.Now
            Catch ex As Exception
                ' Any other failure stores the message in the session for the error page and
                ' issues a forms-authentication ticket for GlobalSettings.User. The redirect to
                ' errorpage.aspx with endResponse True then ends the request.
                context.Session("error") = ex.Message
                FormsAuthentication.RedirectFromLoginPage(GlobalSettings.User, False)
                context.Response.Redirect("errorpage.aspx", True)
            End Try

        End If

        Return SettingsReadComplete
    End Function



    ''' <summary>
    ''' Walks UsersTable in order and stops at the first matching entry, so an earlier entry's
    ''' options win. An entry matches when its Usr_id, Username or UserAlias equals the user's Mail
    ''' ignoring case, or when its UserAlias is $memberof= followed by a group that one of the
    ''' user's MemberOf entries names. On a match it copies the entry's options into ModParam and
    ''' the session and sets the master flag, plus the super-master flag for admin entries; it never
    ''' sets either flag back to False.
    ''' </summary>
    Private Function CheckNormalUser(ByVal user As OofUser, ByVal context As HttpContext) As Boolean
        Dim lret As Boolean = False
        ' check entry
        For i As Integer = 0 To GlobalSettings.UsersTable.Count - 1
            Dim eu As UsersTableReader = GlobalSettings.UsersTable.Item(i)
            ' user must not be Nothing: with a non-empty table, reading user.Mail throws here, and
            ' ReadSettings catches and logs the exception.
            Log.Debug("CheckNormalUser user: " & user.Mail.ToLower)
            If eu.Usr_id.ToLower = user.Mail.ToLower Then lret = True
            If eu.Username.ToLower = user.Mail.ToLower Then lret = True
            If eu.UserAlias.ToLower = user.Mail.ToLower Then lret = True

            If eu.UserAlias.ToLower.StartsWith("$memberof=") Then
                ' Substring(10) drops the ten-character "$memberof=" prefix, so "$memberof=Sales"
                ' yields "Sales".
                Dim Gr As String = eu.UserAlias.Substring(10)
                For i2 As Integer = 0 To user.MemberOf.Count - 1
                    Dim s_cn As String = String.Empty
                    ' For a DN like "CN=Sales,OU=X" the search is "cn=sales,", so
                    ' "CN=SalesTeam,..." does not match Sales. A DN not starting with "cn=" must
                    ' equal the group name.
                    If user.MemberOf(i2).ToLower.StartsWith("cn=") Then
                        s_cn = "cn="
                    End If

                    If user.MemberOf(i2).ToLower = s_cn & Gr.ToLower OrElse user.MemberOf(i2).ToLower.StartsWith(s_cn & Gr.ToLower & ",") Then
                        Log.Debug(String.Format("User {0} found as Member of {1}.", user.Login, Gr))
                        lret = True
                        ' Leaves only the MemberOf loop; the lret check below then ends the outer
                        ' loop.
                        Exit For
                    End If
                Next

            End If


            If lret Then
                ModParam.bnViewShowFwdPnl = eu.ShowForwardPanel
                context.Session("UserShowOnlyThisGrp") = eu.ShowOnlyThisGrp
                context.Session("isMaster") = True
                If eu.bUserIsAdmin Then
                    context.Session("isSuperMaster") = True
                End If
                Exit For ' users id found
            End If

        Next
        Log.Debug("CheckNormalUser Found-Result: " & lret.ToString)
        Return lret
    End Function


#End Region

    ''' <summary>
    ''' Collects user-facing error texts. ReadSettings appends to this list but never clears it, so
    ''' messages pile up until a caller replaces or clears the list.
    ''' </summary>
    Private _errorMessages As List(Of String) = New List(Of String)
    Public Property ErrorMessages() As List(Of String)
        Get
            Return _errorMessages
        End Get
        Set(ByVal value As List(Of String))
            _errorMessages = value
        End Set
    End Property

    Private _infoMessages As List(Of String) = New List(Of String)
    Public Property InfoMessages() As List(Of String)
        Get
            Return _infoMessages
        End Get
        Set(ByVal value As List(Of String))
            _infoMessages = value
        End Set
    End Property

End Class
