''' <summary>
''' Holds all settings as mutable auto-properties, each given a default so a new instance is usable
''' before any value is assigned. Most strings start empty and most flags false; the exceptions are
''' flagged below. The class only stores values: it does no validation and does no loading or
''' saving.
''' </summary>
Public Class clsTorriLorSettings

    Public Property INI_INIVersion As String = String.Empty
    Public Property INI_DatabasePath As String = String.Empty
    Public Property INI_StartUpLanguage As String = String.Empty
    Public Property INI_SQLConnection As String = String.Empty
    ''' <summary>
    ''' Initialised with "", which is the same value as String.Empty used by its neighbours.
    ''' </summary>
    Public Property INI_FormatStringCulture As String = ""
    Public Property INI_ADController As String = String.Empty
    Public Property INI_NoExchange As Boolean = False
    Public Property INI_NoActiveDirectory As Boolean = False
    Public Property INI_PathToServerExecutable As String = String.Empty
    ''' <summary>
    ''' Each _DE setting has a separate _EN counterpart below, and this class does not keep the two
    ''' in sync.
    ''' </summary>
    Public Property INI_ForwardTo_DE As String = String.Empty
    Public Property INI_cbDeliverAndRedirect_DE As String = String.Empty
    Public Property INI_cbfwdInfoOnly_DE As String = String.Empty
    Public Property INI_ForwardTo_EN As String = String.Empty
    Public Property INI_cbDeliverAndRedirect_EN As String = String.Empty
    Public Property INI_cbfwdInfoOnly_EN As String = String.Empty
    Public Property INI_HideUserDialogLogin As Boolean = False
    ''' <summary>
    ''' Unlike most flags here, automatic update checking and debug mode both default to True.
    ''' </summary>
    Public Property INI_UpdateCheckAuto As Boolean = True
    Public Property INI_DebugMode As Boolean = True
    ''' <summary>
    ''' Defaults to log level 2 and is not range-checked here.
    ''' </summary>
    Public Property INI_Loglevel As Integer = 2
    ''' <summary>
    ''' Defaults to -1 rather than 0, so an unset value differs from an explicit 0.
    ''' </summary>
    Public Property INI_FixExchangeVersion As Integer = -1
    Public Property INI_Note_EN As String = String.Empty
    Public Property INI_Note_DE As String = String.Empty

    ''' <summary>
    ''' This proxy flag has no INI_ prefix, unlike every other setting.
    ''' </summary>
    Public Property ProxyUseDefaultCredentials As Boolean = False
    Public Property INI_ProxyServer As String = String.Empty
    ''' <summary>
    ''' Port is kept as a string, so nothing here checks that it is numeric.
    ''' </summary>
    Public Property INI_ProxyPort As String = ""
    Public Property INI_ProxyProtocol As String = ""
    Public Property INI_ProxyServerUser As String = String.Empty
    Public Property INI_ProxyServerPass As String = String.Empty

    Public Property INI_CloudMode As Boolean = False
    Public Property INI_CloudServerUser As String = String.Empty
    Public Property INI_CloudServerPass As String = String.Empty
    Public Property INI_CloudServerDomain As String = String.Empty
    Public Property INI_CloudServerServer As String = String.Empty
    ''' <summary>
    ''' Limit user to that CLOUD group
    ''' bu's/ou's (sub bu's/ou's)
    ''' </summary>
    Public Property INI_CloudGroup As String = String.Empty
    ''' <summary>
    ''' Defaults to True, unlike the other cloud flags.
    ''' </summary>
    Public Property INI_AutoDiscover As Boolean = True
    Public Property INI_CloudWCC As String = String.Empty
    Public Property INI_CloudWCI As String = String.Empty
    ''' <summary>
    ''' Newsletter User
    ''' </summary>
    Public Property INI_CloudISV As Boolean = False
    ''' <summary>
    ''' A signature must be set out of office
    ''' </summary>
    Public Property INI_CloudUAO As Boolean = False
    Public Property INI_CloudAIC As Boolean = False
    Public Property INI_Languageselection As String = String.Empty
    ''' <summary>
    ''' Each instance gets its own empty list, so the property is not Nothing unless it is assigned.
    ''' </summary>
    Public Property INI_DefineLanguage As List(Of clsLanguage) = New List(Of clsLanguage)
    Public Property INI_otherLoginDomain As String = String.Empty
    Public Property INI_UseTLS12 As Boolean = False
    ''' <summary>
    ''' One of the few settings with a non-empty default.
    ''' </summary>
    Public Property INI_AllUsersGroup As String = "Alle Benutzer"
End Class
