''' <summary>
''' Settings read from and written to the signature settings XML (clsCISignXML): one property per
''' option, lists for the numbered list options and fixed arrays for the numbered AD attribute and
''' own value slots. Strings start empty, lists and arrays start non-Nothing.
''' </summary>
Public Class clsCISignSettings

    ''' <summary>Number of slots in INI_DefmyADAttribute, str_def and INI_DefmyOwnValues.</summary>
    Private Const SlotCount As Integer = 10

#Region "Text options"
    ''' <summary>
    ''' Every text option starts as String.Empty, so a fresh instance can be compared or
    ''' concatenated without a Nothing check. The auto-properties do not guard their setters, so a
    ''' caller that assigns Nothing brings that check back. Values are held as plain strings, which
    ''' leaves any parsing, and what to do when the text is empty, to the code that reads them.
    ''' </summary>
    Public Property INI_4_UpdateOoFHeader As String = String.Empty
    Public Property INI_7_ExtensionsID As String = String.Empty
    Public Property INI_7_RoamingAddIndicator As String = String.Empty
    Public Property INI_7_RoamingAddValues As String = String.Empty
    ''' <summary>
    ''' The last sync date is held as text, not as a DateTime. Its format is whatever string was
    ''' stored, so comparing it as a date needs parsing by the caller.
    ''' </summary>
    Public Property INI_AD2ContactLastSyncDate As String = String.Empty
    Public Property INI_AdController As String = String.Empty
    Public Property INI_AddSignatureVText As String = String.Empty
    Public Property INI_AuthenticationMode As String = String.Empty
    Public Property INI_autoaddsignature As String = String.Empty
    Public Property INI_AutoDiscoverUrl As String = String.Empty
    Public Property INI_CloudDomain As String = String.Empty
    Public Property INI_CloudHostName As String = String.Empty
    Public Property INI_CloudJustForGroup As String = String.Empty
    Public Property INI_CloudPass As String = String.Empty
    Public Property INI_CloudUser As String = String.Empty
    Public Property INI_CloudUserExchangeAccount As String = String.Empty
    Public Property INI_CreateFilesInMultipleLanguage As String = String.Empty
    Public Property INI_CreateMultiFilesContains As String = String.Empty
    Public Property INI_CreateMultiFilesStartsWith As String = String.Empty
    Public Property INI_CustomerID As String = String.Empty
    Public Property INI_DBPath As String = String.Empty
    Public Property INI_DeleteIgnoreThisGroup As String = String.Empty
    Public Property INI_EWSdomain As String = String.Empty
    Public Property INI_EWSJustForGroup As String = String.Empty
    Public Property INI_EWSMail As String = String.Empty
    Public Property INI_EWSMailboxPassword As String = String.Empty
    Public Property INI_EWSMailboxUser As String = String.Empty
    Public Property INI_EWSpassword As String = String.Empty
    Public Property INI_EWSServerUrl As String = String.Empty
    Public Property INI_EWSSettingsUrl As String = String.Empty
    Public Property INI_EWSuser As String = String.Empty
    Public Property INI_ExchangeFixVersion As String = String.Empty
    Public Property INI_ExchangeLanguage As String = String.Empty
    Public Property INI_ExchangeServer As String = String.Empty
    Public Property INI_ExchangeServerDomain As String = String.Empty
    Public Property INI_ExchangeServerPass As String = String.Empty
    Public Property INI_ExchangeServerUser As String = String.Empty
    Public Property INI_ExchangeServerVersion As String = String.Empty
    Public Property INI_ExternalPicturePath As String = String.Empty
    Public Property INI_GALDisplay As String = String.Empty
    Public Property INI_GMailAccount As String = String.Empty
    Public Property INI_GMailDomain As String = String.Empty
    Public Property INI_GMailJustForGroup As String = String.Empty
    Public Property INI_GMailSettingsExePath As String = String.Empty
    Public Property INI_Intern As String = String.Empty
    Public Property INI_Language As String = String.Empty
    Public Property INI_LdapAuth As String = String.Empty
    Public Property INI_LdapKey As String = String.Empty
    Public Property INI_LdapPass As String = String.Empty
    Public Property INI_LdapUser As String = String.Empty
    Public Property INI_Logfile As String = String.Empty
    Public Property INI_LSSTemplate As String = String.Empty
    Public Property INI_MailFrom As String = String.Empty
    Public Property INI_MailPass As String = String.Empty
    Public Property INI_MailServer As String = String.Empty
    Public Property INI_MailSubject As String = String.Empty
    Public Property INI_MailTo As String = String.Empty
    Public Property INI_MailUser As String = String.Empty
    Public Property INI_MaintenanceDate As String = String.Empty
    Public Property INI_OSDTime As String = String.Empty
    Public Property INI_Osp As String = String.Empty
    Public Property INI_OtherDomain As String = String.Empty
    Public Property INI_OWAJustForGroup As String = String.Empty
    Public Property INI_PathForMultiUserSignatures As String = String.Empty
    Public Property INI_PicFromSig As String = String.Empty
    Public Property INI_PicxHeight As String = String.Empty
    Public Property INI_PicxLeft As String = String.Empty
    Public Property INI_PicxQuality As String = String.Empty
    Public Property INI_PicxTop As String = String.Empty
    Public Property INI_PicxWidth As String = String.Empty
    Public Property INI_Protocol As String = String.Empty
    Public Property INI_ProxyPort As String = String.Empty
    Public Property INI_ProxyProtocol As String = String.Empty
    Public Property INI_ProxyServer As String = String.Empty
    Public Property INI_QRBackColor As String = String.Empty
    Public Property INI_QRForeColor As String = String.Empty
    Public Property INI_QRXValue As String = String.Empty
    Public Property INI_Rac As String = String.Empty
    Public Property INI_Racf As String = String.Empty
    Public Property INI_RacFTT As String = String.Empty
    Public Property INI_Rbc As String = String.Empty
    Public Property INI_RbcFTT As String = String.Empty
    Public Property INI_RenameTo As String = String.Empty
    Public Property INI_Replace2 As String = String.Empty
    Public Property INI_RtfTag As String = String.Empty
    Public Property INI_SaveDateTimeUTC As String = String.Empty
    Public Property INI_SepArray As String = String.Empty
    Public Property INI_SepEnd As String = String.Empty
    Public Property INI_SepMidE As String = String.Empty
    Public Property INI_SepMidS As String = String.Empty
    Public Property INI_SepStart As String = String.Empty
    Public Property INI_Serial As String = String.Empty
    Public Property INI_SQLConnection As String = String.Empty
    Public Property INI_SQLPass As String = String.Empty
    Public Property INI_TemplatePath As String = String.Empty
    Public Property INI_TerminalServer As String = String.Empty
    Public Property INI_UserDataPath As String = String.Empty
    Public Property INI_UserExchangeAccount As String = String.Empty
    Public Property INI_Username As String = String.Empty
    Public Property INI_UseTxtforOWAEndTag As String = String.Empty
    Public Property INI_UseTxtforOWAStartTag As String = String.Empty
    Public Property INI_WebCode As String = String.Empty
#End Region

#Region "Switches"
    ''' <summary>
    ''' Switches carry no initializer, so a new instance has every one of them False. A switch that
    ''' should start as True has to be set by whoever fills the object, because False here cannot
    ''' tell "off" from "never set".
    ''' </summary>
    Public Property INI_3_Delete_NewStationery As Boolean
    Public Property INI_3_Delete_NewTheme As Boolean
    Public Property INI_4_CreateMacInfoFile As Boolean
    Public Property INI_4_SetContact As Boolean
    Public Property INI_4_UpdateOoF As Boolean
    Public Property INI_4_UseTxtforOOF As Boolean
    Public Property INI_5_NotSavejpegPhoto As Boolean
    Public Property INI_5_NotSaveThumnail As Boolean
    Public Property INI_Addb As Boolean
    Public Property INI_AddSignatureVComputername As Boolean
    Public Property INI_AddSignatureVersion As Boolean
    Public Property INI_AddxData2x1ToMemberOf As Boolean
    Public Property INI_Allacounts As Boolean
    Public Property INI_AllowUserData As Boolean
    Public Property INI_AutoAddSignatureOnReply As Boolean
    Public Property INI_CloudAutoDiscover As Boolean
    Public Property INI_CloudImpersonate As Boolean
    Public Property INI_ComputerAsUsername As Boolean
    Public Property INI_CreateRtfFromHtm As Boolean
    Public Property INI_Debug As Boolean
    Public Property INI_DebugOnlyErrors As Boolean
    Public Property INI_DeleteOtherSignatures As Boolean
    Public Property INI_DeleteRegKeySendPicturesWithDocument As Boolean
    Public Property INI_DeploySubFolders As Boolean
    Public Property INI_DetectAccountAutomatic As Boolean
    Public Property INI_DetectSendASotherUsers As Boolean
    Public Property INI_DisableRoamingSignatures As Boolean
    Public Property INI_DisallowUserChange As Boolean
    Public Property INI_DoNotDeleteOWASig As Boolean
    Public Property INI_EWSIsConfigured As Boolean
    Public Property INI_EWSOnCloud As Boolean
    Public Property INI_EWSOUser As Boolean
    Public Property INI_EWSSyncUsers As Boolean
    Public Property INI_EWSUseSSL As Boolean
    Public Property INI_EWSWhileUserNotinAD As Boolean
    Public Property INI_EWSXML As Boolean
    Public Property INI_ExchangeImpersonate As Boolean
    Public Property INI_ExitEWSifAD As Boolean
    Public Property INI_HandleImages2016 As Boolean
    Public Property INI_Ioc As Boolean
    Public Property INI_IsCIPVerified As Boolean
    Public Property INI_JustDeploySignatures As Boolean
    Public Property INI_LicenceFromCICloudPortal As Boolean
    Public Property INI_LowerCaseMail As Boolean
    Public Property INI_LowerCaseSignature As Boolean
    Public Property INI_LSSTemplateForOwaOnly As Boolean
    Public Property INI_MailLogsOverMail As Boolean
    Public Property INI_MailOnlyOnError As Boolean
    Public Property INI_MailStatisticOverMail As Boolean
    Public Property INI_MFCCreate As Boolean
    Public Property INI_MFECreate As Boolean
    Public Property INI_MFSCreate As Boolean
    Public Property INI_ModeAuto As Boolean
    Public Property INI_NoAdExit As Boolean
    Public Property INI_NoCloudUpdate As Boolean
    Public Property INI_NoExchAdd As Boolean
    Public Property INI_NoLog As Boolean
    Public Property INI_Nosplash As Boolean
    Public Property INI_Office2013SendPicturesWithDocument As Boolean
    Public Property INI_OnlyDefaultProfile As Boolean
    Public Property INI_OnlyIfInGroup As Boolean
    Public Property INI_OnScreenDebug As Boolean
    Public Property INI_ProcessBaseUser As Boolean
    Public Property INI_QRAutoResize As Boolean
    Public Property INI_QRReplaceUmlauts As Boolean
    Public Property INI_QRTransparent As Boolean
    Public Property INI_QRUseNew As Boolean
    Public Property INI_RemovePictureInOwa As Boolean
    Public Property INI_SetCloud As Boolean
    Public Property INI_SetFonts As Boolean
    Public Property INI_SetGMail As Boolean
    Public Property INI_SetOWA As Boolean
    Public Property INI_SetReg As Boolean
    Public Property INI_SignaturesReadonly As Boolean
    Public Property INI_UseActiveDirectory As Boolean
    Public Property INI_UseAutoDiscover As Boolean
    Public Property INI_UseExchHSN As Boolean
    Public Property INI_UserFromCICloudPortal As Boolean
    Public Property INI_UseTxtforOWA As Boolean
    Public Property INI_UseUnicode As Boolean
    Public Property INI_UseUnicodeManually As Boolean
#End Region

#Region "Numbers"
    ''' <summary>
    ''' Numeric options default to 0 like any Integer, and 0 is also a storable value, so the type
    ''' alone cannot show whether a number was set. Nothing in this class bounds them, so negative
    ''' or oversized values are kept as given.
    ''' </summary>
    Public Property INI_CheckID As Integer
    Public Property INI_FixExchangeVersion As Integer
    Public Property INI_MaintenanceDuration As Integer
    Public Property INI_QRImageZize As Integer
    Public Property INI_Quantity As Integer
    Public Property INI_Version As Integer
    Public Property INI_ViewMode As Integer
#End Region

#Region "Numbered list options"
    ''' <summary>
    ''' Each New List initializer runs once per instance, so two settings objects never share a
    ''' list, and adding to one leaves the other untouched. The lists start empty, not Nothing, so
    ''' For Each over them does nothing until entries are added. A caller can still replace a list
    ''' through the setter, including with Nothing.
    ''' </summary>
    Public Property INI_3_DefAccountData As New List(Of String)
    Public Property INI_3_DefDomainValues As New List(Of String)
    Public Property INI_3_DefExceptions As New List(Of String)
    Public Property INI_3_DefmyDeleteIfEmpty As New List(Of String)
    Public Property INI_3_DefmyMailServers As New List(Of String)
    Public Property INI_3_DefRacfG As New List(Of String)
    Public Property INI_3_DefRbcfG As New List(Of String)
    Public Property INI_3_DefReplaceByMemberOrOU As New List(Of String)
    Public Property INI_3_RegFontKey As New List(Of String)
    Public Property INI_4_DefAutoGroup As New List(Of String)
    Public Property INI_5_DefCopyFiles As New List(Of String)
    Public Property INI_5_DefFormatRAC As New List(Of String)
    Public Property INI_5_DefFormatRBC As New List(Of String)
    Public Property INI_5_DefReplaceByDate As New List(Of String)
    Public Property INI_5_DefReplaceInVariables As New List(Of String)
    Public Property INI_7_DefExtensions As New List(Of String)
    Public Property INI_EWSDefLocalToADAccount As New List(Of String)
#End Region

#Region "Numbered slots"
    ''' <summary>AD attribute names; option DefmyADAttributeN is slot N-1.</summary>
    Public Property INI_DefmyADAttribute As String() = EmptySlots()
    ''' <summary>Own values; option DefmyOwnValuesN is slot N-1 (@@ovN / ##ovN).</summary>
    Public Property INI_DefmyOwnValues As String() = EmptySlots()
    ''' <summary>Values found for the AD attributes of the last user mapped, slot by slot.</summary>
    Public Property str_def As String() = EmptySlots()

    ''' <summary>Old (version 4) account arrays; the reader grows them as it finds AccountNameN.</summary>
    Public Property INI_Version4_strAccountName As String() = New String() {}
    ''' <summary>
    ''' Like the account-name array above it, this one starts with length zero rather than Nothing,
    ''' so loops and Length checks work before anything is read. An array cannot grow in place: each
    ''' enlargement makes a new array. Because the three arrays are separate properties, each has to
    ''' be grown on its own.
    ''' </summary>
    Public Property INI_Version4_strSignatureName As String() = New String() {}
    ''' <summary>
    ''' Nothing in this class keeps the three version 4 arrays the same length. Code that pairs them
    ''' by index must check each array's bounds.
    ''' </summary>
    Public Property INI_Version4_strSignatureRFName As String() = New String() {}

    ''' <summary>Last index of INI_DefmyADAttribute (not a count).</summary>
    Public ReadOnly Property AdAttributeLength As Integer
        Get
            ' Length - 1 gives the highest valid index, not a count. With the ten slots from
            ' EmptySlots it returns 9, which fits For i = 0 To AdAttributeLength. It follows the
            ' array actually assigned, so a replacement array of another size changes the result.
            ' An empty array gives -1, and such a loop then runs zero times.
            Return INI_DefmyADAttribute.Length - 1
        End Get
    End Property

    ''' <summary>Last index of INI_DefmyOwnValues (not a count).</summary>
    Public ReadOnly Property OwnVariablesLength As Integer
        Get
            ' The same last-index rule applies to own values. Ten slots give 9, so option
            ' DefmyOwnValues10 sits at index 9 and @@ov1 at index 0. Code that treats this value
            ' as a count would skip the final slot.
            Return INI_DefmyOwnValues.Length - 1
        End Get
    End Property

    ''' <summary>The AD attribute name in slot index.</summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As String
        Get
            ' Indexing the settings object reads INI_DefmyADAttribute only, never str_def or the
            ' own values: settings(0) returns the name held for option DefmyADAttribute1. An index
            ' below 0 or above AdAttributeLength throws IndexOutOfRangeException, because there is
            ' no range check here. There is no setter either, so slots are changed through the
            ' array itself.
            Return INI_DefmyADAttribute(index)
        End Get
    End Property

    ''' <summary>
    ''' Builds a fresh array on every call. Each of the three slot properties calls it in its own
    ''' initializer, so they never share storage, and writing a found value into str_def cannot
    ''' change an attribute name or an own value.
    ''' </summary>
    Private Shared Function EmptySlots() As String()
        ' Enumerable.Repeat fills all SlotCount entries with String.Empty, so with SlotCount 10
        ' every index from 0 to 9 reads as an empty string. A plain New String(SlotCount - 1) {}
        ' would hold Nothing in each slot instead.
        Return Enumerable.Repeat(String.Empty, SlotCount).ToArray()
    End Function
#End Region

End Class
