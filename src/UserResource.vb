' Carries out one user's mailbox work against Exchange Web Services: reading and writing
' out-of-office settings, building, comparing and removing a forwarding rule (or AD forwarding),
' filling reply templates with absence dates and forwarding details, and creating or deleting
' tagged out-of-office appointments. Each instance wraps one OofUser (_user, exposed as User) and
' a clsWebService in cWS that many methods create on first use, point at a mailbox with
' InitSession2010, and skip their work when that fails. Many methods also read and write the
' global gSettings, above all mySelected_user, so the forwarding fields there and on User act as
' both input and output between calls. Appointments are written with an 'id' extended property so
' that the delete methods can find them again. The Shared folderTable keeps one walk of the public
' folder tree for all instances.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.ServiceModel
Imports Independentsoft.Exchange
Imports Telerik.Web.Services.MicrosoftAjax.ScriptGenerator
Imports galnetix.clsRServices
Imports System.Drawing

Public Class UserResource
  Private ReadOnly Log As CILogger = NLog.LogManager.GetCurrentClassLogger(GetType(CILogger))
  ''' <summary>
  ''' Filled by SearchFolderStructure with every folder below a start folder, keyed by folder id; it
  ''' belongs to this instance, and Dictionary.Add throws on a repeated id, so the same tree cannot
  ''' be walked into it twice.
  ''' </summary>
  Protected foldersTable As New Dictionary(Of String, Independentsoft.Exchange.Folder)
  Private _user As oofUser
  ''' <summary>
  ''' Calendar owner of the most recent DateToLocalFolder2010 or DateKillInLocalFolder2010 call;
  ''' each of those calls overwrites it before building its folder id.
  ''' </summary>
  Private _ewsRessource As Independentsoft.Exchange.Mailbox
  ''' <summary>
  ''' Created on first use by many methods, with the global settings or, in SetOofSettings,
  ''' HandleWLB and ReleaseWLB, with the settings passed in; GetOptionsFromMailbox,
  ''' FetchAppointment, SetForwardInfo's rule path and DateKillInPublicFolder2010 use it without
  ''' creating it, so an earlier call must have set it.
  ''' </summary>
  Private cWS As clsWebService
  Private _processId As String
  ''' <summary>
  ''' Shared by all instances and holding folder id to Folder for the public folder tree; callers
  ''' fill it only while it is empty, so the first walk is reused for the life of the process, and
  ''' GetFolderPath reads parents from it.
  ''' </summary>
  Private Shared folderTable As New Hashtable()
  ''' <summary>
  ''' CType to clsReplacements.myFormat converts by underlying value, so the order of these members
  ''' decides which clsReplacements.myFormat value each one becomes.
  ''' </summary>
  Public Enum myFormat
    htm
    rtf
    txt
  End Enum
  ''' <summary>
  ''' Looks the user up by account name through UserFromAnyWhere; no service or session is created
  ''' until a method needs one.
  ''' </summary>
  Public Sub New(sAMAccountName As String)
    _user = UserFromAnyWhere.Instance.GetUserBysAmAccountName(sAMAccountName)
  End Sub

  Public Sub New(user As OofUser)
    _user = user
  End Sub

  ''' <summary>
  ''' Also tags the logger with the process id and the user's mail, so user must not be Nothing
  ''' here; the other constructors leave the log properties as they are.
  ''' </summary>
  Public Sub New(user As OofUser, processId As String)
    _user = user
    _processId = processId
    Log.SetLogPropertiesOOF(processId, user.Mail)
  End Sub

  ''' <summary>
  ''' Reads through cWS.ewsService as it already stands; Shared_GetOptionsFromMailbox decides what
  ''' happens when no options exist.
  ''' </summary>
  Public Function GetOptionsFromMailbox(mailbox As String) As OwaOptions
    Return Shared_GetOptionsFromMailbox(cWS.ewsService, mailbox)
  End Function

  ''' <summary>
  ''' Reads the OWA options stored on the root folder of the given mailbox. Options found on the
  ''' server are logged and returned unchanged; when the server returns Nothing, options holding a
  ''' fixed placeholder signature are created (or, on a MailboxUpgrade response, updated) and then
  ''' read back. Service-request and web exceptions end in Nothing.
  ''' </summary>
  Public Function Shared_GetOptionsFromMailbox(IService As Service, mailbox As String) As OwaOptions
    Dim xMailBox As New Mailbox(mailbox)
    Log.Debug("Shared_GetOptionsFromMailbox xMailBox: " & mailbox)
    Dim xRootFolder As _
            New StandardFolderId(StandardFolder.Root, xMailBox)
    Log.Debug("Shared_GetOptionsFromMailbox xRootFolder")
    Dim options As OwaOptions = Nothing
    Try
      Log.Debug("Shared_GetOptionsFromMailbox GetOptions: " & mailbox)
      options = IService.GetOwaOptions(xRootFolder)
      Log.Debug("Shared_GetOptionsFromMailbox GetOptions done")
      If options IsNot Nothing Then
        Log.Debug("InitMailbox read options OK" & mailbox)
        ' Logs each option value as read; nothing is changed on this branch.
        Log.Debug("User OWA options BEFORE update -- START")
        Log.Debug("AlwaysShowBcc:" & options.AlwaysShowBcc)
        Log.Debug("AlwaysShowFrom:" & options.AlwaysShowFrom)
        Log.Debug("AutoAddSignature:" & options.AutoAddSignature)
        Log.Debug("AutoAddSignature:" & options.AutoAddSignatureOnReply)
        Log.Debug("CheckNameInContactsFirst:" & options.CheckNameInContactsFirst)
        Log.Debug("ComposeMarkup:" & options.ComposeMarkup)
        Log.Debug("ConversationSortOrder:" & options.ConversationSortOrder)
        Log.Debug("DateFormat:" & options.DateFormat)
        Log.Debug("EmptyDeletedItemsOnLogoff:" & options.EmptyDeletedItemsOnLogoff)
        Log.Debug("EnableReminders:" & options.EnableReminders)
        Log.Debug("FirstWeekOfYear:" & options.FirstWeekOfYear)
        Log.Debug("FontName:" & options.FontName)
        Log.Debug("FontSize:" & options.FontSize)
        Log.Debug("FontColor:" & options.FontColor)
        Log.Debug("FontFlags:" & options.FontFlags)
        Log.Debug("FormatBarState:" & options.FormatBarState)
        Log.Debug("HideDeletedItems:" & options.HideDeletedItems)
        Log.Debug("HourIncrement:" & options.HourIncrement)
        Log.Debug("IsOptimizedForAccessibility:" & options.IsOptimizedForAccessibility)
        Log.Debug("IsQuicklinksBarVisible:" & options.IsQuicklinksBarVisible)
        Log.Debug("MarkAsReadDelayTime:" & options.MarkAsReadDelayTime)
        Log.Debug("NewItemNotify:" & options.NewItemNotify)
        Log.Debug("NextSelection:" & options.NextSelection)
        Log.Debug("PreviewMarkAsRead:" & options.PreviewMarkAsRead)
        Log.Debug("ReadReceipt:" & options.ReadReceipt)
        Log.Debug("SendAsItemsCopiedTo:" & options.SendAsItemsCopiedTo)
        Log.Debug("SendOnBehalfOfCopiedTo:" & options.SendOnBehalfOfCopiedTo)
        Log.Debug("ShowTreeInListView:" & options.ShowTreeInListView)
        Log.Debug("ShowWeekNumbers:" & options.ShowWeekNumbers)
        Log.Debug("SignatureHtml:" & options.SignatureHtml)
        Log.Debug("SignatureText:" & options.SignatureText)
        Log.Debug("SpellingCheckBeforeSend:" & options.SpellingCheckBeforeSend)
        Log.Debug("SpellingDictionaryLanguage:" & options.SpellingDictionaryLanguage)
        Log.Debug("SpellingIgnoreMixedDigits:" & options.SpellingIgnoreMixedDigits)
        Log.Debug("SpellingIgnoreUpperCase:" & options.SpellingIgnoreUpperCase)
        Log.Debug("ThemeStorageId:" & options.ThemeStorageId)
        Log.Debug("TimeFormat:" & options.TimeFormat)
        Log.Debug("TimeZone:" & options.TimeZone)
        Log.Debug("WeekStartDay:" & options.WeekStartDay)
        Log.Debug("User OWA options BEFORE update -- END")
        Return options
      Else
        Log.Debug("Shared_GetOptionsFromMailbox options are nothing " & mailbox)
        Try
          ' The culture is set on the service object itself, so it stays de-DE for any later
          ' request made through IService.
          IService.MailboxCulture = "de-DE"
          Dim doCreate As Boolean = False
          ' On this branch options is always Nothing, so a new OwaOptions is built and the create
          ' path is taken.
          If options Is Nothing Then
            options = New Independentsoft.Exchange.OwaOptions()
            doCreate = True
          End If
          ' A fixed placeholder HTML and text signature is stored, with AutoAddSignature switched
          ' on.
          options.SignatureHtml = "<html><body><b>" & "galveno-solution INIT" & "</b></body></html>"
          options.SignatureText = "galveno-solution INIT"
          options.AutoAddSignature = True
          Dim result As Response = Nothing
          If doCreate = True Then
            Log.Debug("Shared_GetOptionsFromMailbox newmailbox")
            result = IService.CreateOwaOptions(options, xRootFolder)
            Log.Debug("Shared_GetOptionsFromMailbox ResponseCode: " & result.ResponseCode)
            ' A MailboxUpgrade response to the create is answered by sending the same options as
            ' an update.
            If result.ResponseCode = ResponseCode.MailboxUpgrade Then
              result = IService.UpdateOwaOptions(options)
              Log.Debug("Shared_GetOptionsFromMailbox UpdateOptions1")
            End If
          Else
            result = IService.UpdateOwaOptions(options)
            Log.Debug("Shared_GetOptionsFromMailbox UpdateOptions2")
          End If
          ' Read back so that the caller receives what the server stored rather than the local
          ' object.
          options = IService.GetOwaOptions(xRootFolder)
          Return options
        Catch exA As ServiceRequestException
          Log.Debug("Shared_GetOptionsFromMailbox exA:" & exA.Message)
          Console.WriteLine("Error: " & exA.Message)
          Console.Read()
        Catch exA2 As WebException
          Log.Debug("Shared_GetOptionsFromMailbox exA2:" & exA2.Message)
          Console.WriteLine("Error: " & exA2.Message)
          Console.Read()
        End Try
      End If
    Catch ex As ServiceRequestException
      Log.Debug("Shared_GetOptionsFromMailbox SRE ex1:" & ex.Message)
    Catch ex As WebException
      Log.Debug("Shared_GetOptionsFromMailbox ex1:" & ex.Message)
    End Try
    ' Reached after any caught exception, so Nothing covers both a failed read and a failed
    ' create.
    Return Nothing
  End Function


  ''' <summary>
  ''' Copies the forwarding target's directory details onto gSettings.mySelected_user. ForwardDGN,
  ''' when set, replaces info.Forward in place before the lookup; nothing changes when info.Forward
  ''' is empty or the lookup finds no user. The indexed slots 1 to 14 of the selected user take the
  ''' target's xData values.
  ''' </summary>
  Public Sub FillSelectedUser(info As UserPropertiesInfo)
    If Not String.IsNullOrEmpty(info.Forward) Then
      ' ad empty!
      If Not String.IsNullOrEmpty(info.ForwardDGN) Then
        info.Forward = info.ForwardDGN
      End If
      Dim forwardingAddress As OofUser = UserFromAnyWhere.Instance.GetUserBysAmAccountName(info.Forward)
      If forwardingAddress IsNot Nothing Then
        Log.Debug("FillSelectedUser")
        gSettings.mySelected_user.AltRecipient = forwardingAddress.OurDisplayName
        gSettings.mySelected_user.AltRecipientmail = forwardingAddress.Mail
        gSettings.mySelected_user.AltRecipienttelephoneNumber = forwardingAddress.TelephoneNumber
        gSettings.mySelected_user.AltRecipientMobile = forwardingAddress.mobile
        gSettings.mySelected_user.AltRecipientfacsimileTelephoneNumber = forwardingAddress.FacsimileTelephoneNumber
        gSettings.mySelected_user.AltRecipienthomePhone = forwardingAddress.homePhone
        gSettings.mySelected_user.altgivenName = forwardingAddress.givenName
        gSettings.mySelected_user.altsn = forwardingAddress.sn
        gSettings.mySelected_user.altTitle = forwardingAddress.title
        gSettings.mySelected_user.altDisplayname = forwardingAddress.DisplayName
        gSettings.mySelected_user.altPhysicalDeliveryOfficeName = forwardingAddress.PhysicalDeliveryOfficeName
        For i As Integer = 1 To 14
          gSettings.mySelected_user(i) = forwardingAddress.xData(i)
        Next
      End If
    End If

  End Sub

  ''' <summary>
  ''' An empty or Nothing id returns a new, empty UserPropertiesInfo without touching the service;
  ''' otherwise the result comes straight from cWS, which must already exist.
  ''' </summary>
  Public Function FetchAppointment(ExchangeID As String) As UserPropertiesInfo
    Dim retval As New UserPropertiesInfo()
    If String.IsNullOrEmpty(ExchangeID) = True Then
      Return retval
    End If
    retval = cWS.Service_Appointment_GetByExchangeID(ExchangeID)
    Return retval
  End Function

  ''' <summary>
  ''' Rewrites the current out-of-office state: an Enabled or Scheduled reply is first written as
  ''' Disabled and then written back in its old state, each write being a full SetOofSettings round
  ''' trip. A Disabled state, or settings that cannot be read, leave the server untouched.
  ''' </summary>
  Public Sub ResetOOF()
    Dim oofSettings As OutOfOffice = GetOofSettings(False, gSettings.GlobalSettings)
    If oofSettings Is Nothing Then
      Exit Sub
    End If
    If oofSettings.State = OutOfOfficeState.Enabled Then
      oofSettings.State = OutOfOfficeState.Disabled
      SetOofSettings(oofSettings, gSettings.GlobalSettings)
      ' The second write reuses the reply texts the first write already converted in place;
      ' converting converted text returns it unchanged, since every path either leaves no newlines
      ' or returns the text as it came.
      oofSettings.State = OutOfOfficeState.Enabled
      SetOofSettings(oofSettings, gSettings.GlobalSettings)
    ElseIf oofSettings.State = OutOfOfficeState.Scheduled Then
      oofSettings.State = OutOfOfficeState.Disabled
      SetOofSettings(oofSettings, gSettings.GlobalSettings)
      oofSettings.State = OutOfOfficeState.Scheduled
      SetOofSettings(oofSettings, gSettings.GlobalSettings)
    End If
  End Sub
  ''' <summary>
  ''' Returns a new OofUser built from sMail once a session for that mail opens; the ResolveNames
  ''' call searches Active Directory with the user's login. When the session cannot be opened no
  ''' Return is reached, so the caller gets Nothing.
  ''' </summary>
  Public Function ResolveUser(sMail As String) As OofUser
    Dim user As New OofUser(sMail)
    If cWS Is Nothing Then
      cWS = New clsWebService(gSettings.GlobalSettings,False)
    End If
    If cWS.InitSession2010(sMail) = True Then
      Dim resolveNamesResponse As ResolveNamesResponse = cWS.ewsService.ResolveNames(user.Login, True, ResolveNamesSearchScope.ActiveDirectory)
      For x = 0 To resolveNamesResponse.Resolutions.Count - 1
        Dim resolution As Resolution = resolveNamesResponse.Resolutions(x)
        If resolution IsNot Nothing AndAlso resolution.Mailbox IsNot Nothing Then
          With resolution.Mailbox
            Dim str As String() = New String() {.Name, .EmailAddress}
          End With
        End If
        If resolution IsNot Nothing AndAlso resolution.Contact IsNot Nothing Then
          With resolution.Contact
          End With
        End If
      Next
      Return user
    End If
  End Function

  ''' <summary>
  ''' Opens a session for User.Mail and returns that mailbox's out-of-office settings with both
  ''' reply texts set to a string. It returns Nothing when User is Nothing or the session cannot be
  ''' opened.
  ''' </summary>
  Public Function GetOofSettings(addUTCTime As Boolean, cSettings As Settings) As OutOfOffice
    Dim oofSettings As New OutOfOffice
    If cWS Is Nothing Then
      cWS = New clsWebService(gSettings.GlobalSettings, False)
    End If

    If User IsNot Nothing Then
      ' For one fixed mailbox the mail is swapped for another before the session opens; the change
      ' is written onto User and stays there for later calls on this instance.
      If User.Mail.ToLower = "admin@customer-a.example" Then
        User.Mail = "j.doe@vendor.example"
      End If
      If User.Mail.ToLower = "jane.roe@customer-b.example" Then
      End If
      If cWS.InitSession2010(User.Mail) = True Then
        Log.Info("-- GetOofSettings 1: " & User.Mail)
        oofSettings = cWS.WebServiceGet(User.Mail)
        Log.Trace("--> GetOofSettings: 2")
        ' A missing reply text becomes an empty string, so SetOofSettings and other callers can
        ' use string methods on it; a present text is kept as read.
        If oofSettings.ExternalReply.Message IsNot Nothing Then
          Try
            oofSettings.ExternalReply.Message = oofSettings.ExternalReply.Message
          Catch ex As Exception
            Log.Error(ex.ToString, "Error in Translate EX-Message to Text")
          End Try
        Else
          oofSettings.ExternalReply.Message = String.Empty
        End If
        If oofSettings.InternalReply.Message IsNot Nothing Then
          Try
            oofSettings.InternalReply.Message = oofSettings.InternalReply.Message
          Catch ex As Exception
            Log.Error(ex.ToString, "Error in Translate INT-Message to Text")
          End Try
        Else
          oofSettings.InternalReply.Message = String.Empty
        End If
        Return oofSettings
      End If
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' Writes only state, audience, duration and both replies, through a fresh OutOfOffice, so no
  ''' other field of oofSettings reaches the server. The reply texts of the passed
  ''' object are changed in place. It returns silently when the session cannot be opened, and a
  ''' failing WebServiceSet is only logged.
  ''' </summary>
  Public Sub SetOofSettings(oofSettings As OutOfOffice, cSettings As Settings)
    Log.Debug("SetOofSettings: " & User.Mail)
    Try
      If cWS Is Nothing Then
        cWS = New clsWebService(cSettings, False)
      End If

      If cWS.InitSession2010(User.Mail) = False Then
        Exit Sub
      End If


      Dim mySettings As New OutOfOffice()

      ' Duration is copied only when present, so a Nothing duration stays unset on the object that
      ' is written.
      mySettings.State = oofSettings.State
      mySettings.ExternalAudience = oofSettings.ExternalAudience

      If oofSettings.Duration IsNot Nothing Then
        ' Duration times come in as UTC (from Exchange or converted by the caller).
        mySettings.Duration = New TimeDuration(oofSettings.Duration.StartTime, oofSettings.Duration.EndTime)
      End If

      Log.Trace("SetOofSettings - 1")
      ' Empty or Nothing becomes an empty string; any other text goes through
      ' getOofMessageRepresentation, so 'Away', a newline and 'Back Monday' is sent as
      ' 'Away<br>Back Monday'.
      If String.IsNullOrEmpty(oofSettings.ExternalReply.Message) Then
        oofSettings.ExternalReply.Message = String.Empty
      Else
        oofSettings.ExternalReply.Message = getOofMessageRepresentation(oofSettings.ExternalReply.Message)
      End If

      Log.Trace("SetOofSettings - 2")
      If String.IsNullOrEmpty(oofSettings.InternalReply.Message) Then
        Log.Trace("SetOofSettings - 3a")
        ' An empty internal reply takes the external reply already converted above, so internal
        ' senders get the same text; this depends on the external branch running first.
        oofSettings.InternalReply.Message = oofSettings.ExternalReply.Message
      Else
        Log.Trace("SetOofSettings - 3b")
        oofSettings.InternalReply.Message = getOofMessageRepresentation(oofSettings.InternalReply.Message)
      End If

      Log.Trace("SetOofSettings - 4")
      mySettings.ExternalReply = New ReplyBody()
      mySettings.ExternalReply.Message = oofSettings.ExternalReply.Message
      Log.Trace("SetOofSettings - 5")
      mySettings.InternalReply = New ReplyBody()
      mySettings.InternalReply.Message = oofSettings.InternalReply.Message

      Log.Trace("SetOofSettings - 6")
      Try
        cWS.WebServiceSet(User.Mail, mySettings)
      Catch ex As Exception
        Log.Error("ERROR SetOofSettings - 7: {0}", ex.ToString)
      End Try
      Log.Trace("SetOofSettings - 8")
    Catch ex As Exception
      ' WebServiceSet failures are caught inside, so what reaches the caller is an exception from
      ' an earlier step, such as creating the service or opening the session, rethrown with its
      ' stack intact.
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Returns True only when a session opens, info.WLBActive is True and CreateWLBRule reports
  ''' success; an inactive WLB request is not treated as an error but still yields False.
  ''' </summary>
  Public Function HandleWLB(info As UserPropertiesInfo, cSettings As Settings) As Boolean
    Dim success As Boolean = False ' Handled ok
    If cWS Is Nothing Then
      cWS = New clsWebService(cSettings, False)
    End If

    If cWS.InitSession2010(User.Mail) = False Then
      Return success
    End If
    If info.WLBActive = True Then
      success = cWS.CreateWLBRule(_user.Mail, info.WLBStart, info.WLBDeliver, info.WLBJustWLB)
    End If
    Return success
  End Function

  ''' <summary>
  ''' Undoes the WLB setup when a rule exists: the rule is deleted, items are moved back to the
  ''' inbox and the WLB folder is removed. The result reflects only the rule deletion; the move
  ''' count and the folder result are only logged.
  ''' </summary>
  Public Function ReleaseWLB(cSettings As Settings) As Boolean
    Dim success As Boolean = False
    If cWS Is Nothing Then
      cWS = New clsWebService(cSettings, False)
    End If

    If cWS.InitSession2010(User.Mail) = False Then
      Return success
    End If

    Dim oRule As clsWorkLifeBalanceReturn = cWS.GetWLBRule(_user.Mail)
    If oRule.IsExist = True Then
      success = cWS.DeleteWLBRule(_user.Mail)
      ' Rule wurde gelöscht, dann alles zurück verschieben, wobei die nicht markierten Elemente vorher filtern
      Log.Info("ReleaseWLB: " & _user.Mail)
      Dim sResult As Integer = cWS.WLBMoveToInbox(_user.Mail, False)
      Log.Info("Released WLB: " & sResult.ToString)
      ' The folder removal is addressed to gSettings.mySelected_user's mailbox, while the steps
      ' before it use User's.
      Dim retValue As String = cWS.DeleteWLBFolder(gSettings.mySelected_user.Mail)
      Log.Info("ReleaseWLB: " & retValue)
    End If
    Return success
  End Function

  ''' <summary>
  ''' Turns a reply text into plain text. Text containing '&lt;html' in any case is cut to start at
  ''' that tag; other text is wrapped in an html body, '&lt;br&gt;' becomes '&lt;br /&gt;' and a run
  ''' of four breaks is dropped. The HTML converter then produces text. Example: 'a&lt;br&gt;b' is
  ''' converted as '&lt;html&gt;&lt;body&gt;a&lt;br /&gt;b&lt;/body&gt;&lt;/html&gt;'.
  ''' </summary>
  Private Function GetOofMessageTextRepresentation(source As String) As String
    If source.IndexOf("<html", StringComparison.OrdinalIgnoreCase) >= 0 Then
      source = source.Substring(source.IndexOf("<html", StringComparison.OrdinalIgnoreCase))
    Else
      source = String.Format("<html><body>{0}</body></html>", source)
      source = source.Replace("<br>", "<br />")
      ' Only the exact sequence of four '<br />' is removed, after the normalisation above; three
      ' breaks in a row stay.
      source = source.Replace("<br /><br /><br /><br />", "")
    End If
    Dim rtfInText As SautinSoft.HtmlToRtf
    rtfInText = New SautinSoft.HtmlToRtf()
    If rtfInText IsNot Nothing Then
      rtfInText.Serial = "YOUR-SAUTINSOFT-SERIAL"
      rtfInText.PreserveHyperlinks = True
      rtfInText.OutputFormat = SautinSoft.HtmlToRtf.eOutputFormat.Text
      Dim textString As String = rtfInText.ConvertString(source)
      ' Removes the last newline and everything after it; output without a newline is returned
      ' whole.
      Dim ix As Integer = textString.LastIndexOf(Environment.NewLine)
      If ix > -1 Then
        textString = textString.Substring(0, ix)
      End If
      Return textString
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' Empty input gives an empty string. Text without a closing html tag, in any case, has each
  ''' Environment.NewLine turned into '&lt;br&gt;', so 'Out', a newline and 'Back' becomes
  ''' 'Out&lt;br&gt;Back'; complete HTML documents come back unchanged. Any exception yields an
  ''' empty string.
  ''' </summary>
  Private Function GetOofMessageHtmlRepresentation(source As String) As String
    Log.Debug("GetOofMessageHtmlRepresentation - 1")
    Log.Trace("Source: " & source)
    If String.IsNullOrEmpty(source) Then
      Return String.Empty
    End If
    Try
      If Not source.ToLower.Contains("</html>") Then
        source = source.Replace(Environment.NewLine, "<br>")
      End If
      Return source
    Catch ex As Exception
      Log.Error("ERROR GetOofMessageHtmlRepresentation: " & ex.ToString)
      Return String.Empty
    End Try
  End Function

  ''' <summary>
  ''' Prepares a reply text for sending. After the newline conversion above, the result counts as
  ''' HTML when it contains '&lt;body' or '&lt;div&gt;' in exact case, or '&lt;br /&gt;',
  ''' '&lt;br&gt;' or '&lt;font&gt;' in any case; only text with none of these markers gets its
  ''' newlines replaced here, which can only happen for text that contains '&lt;/html&gt;' but no
  ''' other marker. Nothing or empty input gives an empty string, and on an exception the original
  ''' message is returned.
  ''' </summary>
  Public Function getOofMessageRepresentation(OofMessage As String) As String
    ' HTML is coded in source! Only convert NewLine to <br>
    Dim strRetvalue As String = String.Empty
    Try
      If Not String.IsNullOrEmpty(OofMessage) Then
        strRetvalue = GetOofMessageHtmlRepresentation(OofMessage)
      End If
      Dim bIsHTML As Boolean = False
      If strRetvalue.IndexOf("<body") > -1 Then
        bIsHTML = True
      End If
      If bIsHTML = False Then
        If strRetvalue.IndexOf("<div>") > -1 Then
          bIsHTML = True
        End If
      End If
      If bIsHTML = False Then
        If strRetvalue.ToLower().IndexOf("<br />") > -1 Then
          bIsHTML = True
        End If
      End If
      If bIsHTML = False Then
        If strRetvalue.ToLower().IndexOf("<br>") > -1 Then
          bIsHTML = True
        End If
      End If
      If bIsHTML = False Then
        If strRetvalue.ToLower().IndexOf("<font>") > -1 Then
          bIsHTML = True
        End If
      End If
      If bIsHTML = False Then
        strRetvalue = strRetvalue.Replace(Environment.NewLine, "<br>")
      End If
    Catch ex As Exception
      Log.Debug(String.Format("Error in UserResource->getOofMessageRepresentation: {0}", ex.ToString))
      strRetvalue = OofMessage
    End Try
    Return strRetvalue
  End Function

  ''' <summary>
  ''' Describes the current forwarding target for display. In AD mode the selected user's
  ''' AltRecipient, a login, is turned into a display name; in rule mode the target comes from the
  ''' mailbox's forwarding rule and is resolved the same way. Either way the display name is written
  ''' back onto gSettings.mySelected_user. A session that cannot be opened returns Nothing.
  ''' </summary>
  Public Function GetForwardInfo() As ForwardInfo
    Dim info As New ForwardInfo()
    Log.Debug("GetForwardInfo: ForwardOverADOnly " & gSettings.GlobalSettings.ForwardOverADOnly)

    ' Save forward value for later resolving of displayname
    Dim oldAltRecipient As String = String.Empty

    ' Falls back to User when no selected user is set, so later steps in both modes read and write
    ' one object.
    If gSettings.mySelected_user Is Nothing Then
      gSettings.mySelected_user = User
    End If

    If gSettings.GlobalSettings.ForwardOverADOnly Then
      ' With AD not connected only an error is logged, and the empty ForwardInfo created above is
      ' returned.
      If ADConnected = True Then
        If gSettings.mySelected_user Is Nothing Then
          gSettings.mySelected_user = UserFromAnyWhere.Instance.GetUserBysAmAccountName(User.Login)
        End If
        info.AltRecipient = gSettings.mySelected_user.AltRecipient
        ' This is a login
        ' Get OurDisplayname from login
        If Not String.IsNullOrEmpty(info.AltRecipient) Then
          oldAltRecipient = info.AltRecipient
          Dim altUser As OofUser = UserFromAnyWhere.Instance.GetUserBysAmAccountName(gSettings.mySelected_user.AltRecipient)
          If altUser IsNot Nothing Then
            info.AltRecipient = altUser.OurDisplayName
          End If
        End If
        info.DeliverAndRedirect = gSettings.mySelected_user.DeliverAndRedirect
        ' From here on mySelected_user.AltRecipient holds the display name instead of the login it
        ' held before.
        gSettings.mySelected_user.AltRecipient = info.AltRecipient
        gSettings.mySelected_user.DeliverAndRedirect = info.DeliverAndRedirect
      Else
        Log.Error("- Active Directory not connected!")
      End If
    Else
      If cWS Is Nothing Then
        cWS = New clsWebService(gSettings.GlobalSettings, False)
      End If

      If cWS.InitSession2010(User.Mail) = False Then
        Log.Error("GetForwardInfo Can't InitSession: " & User.Mail)
        Return Nothing
      End If
      ' RuleForwardingUser returns an email address in AltRecipient, which is then passed to the
      ' account-name lookup.
      info = cWS.RuleForwardingUser(gSettings.GlobalSettings.ForwardInRuleAsAttachent)
      ' the info.AltRecipient is an EmailAddress
      If info IsNot Nothing AndAlso Not String.IsNullOrEmpty(info.AltRecipient) Then
        ' Save forward value for later resolving of displayname
        ' Get OurDisplayname
        oldAltRecipient = info.AltRecipient
        Try
          Dim forwardingAddress As OofUser = UserFromAnyWhere.Instance.GetUserBysAmAccountName(info.AltRecipient)
          If forwardingAddress IsNot Nothing Then
            ' A user without a display name is shown by login, and the login is also written onto
            ' that user object.
            If forwardingAddress.OurDisplayName Is Nothing Then
              forwardingAddress.OurDisplayName = forwardingAddress.Login
            End If
            info.AltRecipient = forwardingAddress.OurDisplayName
            gSettings.mySelected_user.AltRecipient = forwardingAddress.OurDisplayName
            gSettings.mySelected_user.DeliverAndRedirect = info.DeliverAndRedirect
          End If
        Catch ex As Exception
          Log.Debug("Forward user {0} not found!", info.AltRecipient & Environment.NewLine & ex.Message)
          info = Nothing
        End Try
      End If
    End If
    ' info is Nothing only after a rule read that returned Nothing or a lookup that threw; with a
    ' raw value read, e.g. 'x', the result's AltRecipient is 'Error:x', and without one it stays
    ' empty.
    If info Is Nothing Then
      info = New ForwardInfo
      If Not String.IsNullOrEmpty(oldAltRecipient) Then
        info.AltRecipient = String.Format("Error:{0}", oldAltRecipient)
      End If
    End If
    Return info
  End Function

  ''' <summary>
  ''' Applies forwarding for User. Info-only users and users without AltRecipient get only a reset.
  ''' Otherwise, after an optional check that the target is not absent with forwarding of its own,
  ''' AD mode writes forwarding to AD, and rule mode compares a newly built rule with the existing
  ''' one, recreating it only when they differ or none exists. In the info-only, no-recipient and
  ''' no-existing-rule cases the reset is skipped while ignoreWhileLocked is True.
  ''' </summary>
  Public Sub SetForwardInfo(info As ForwardInfo, cSettings As Settings)
    Dim ignoreWhileLocked As Boolean = True ' TRUE: If LockDirectories is activated, we will NOT reset forwarding!
    ' The initial True is replaced at once by CheckforIgnore's result for the user and the
    ' configured groups.
    ignoreWhileLocked = CheckforIgnore(User, gSettings.GlobalSettings.GroupInfoList)
    If User.fwdInfoOnly = True Then
      Try
        Log.Debug("SetForwardInfo-Reset 1a")
        If ignoreWhileLocked = False Then
          ResetForwardInfo()
        Else
          Log.Debug("SetForwardInfo-Reset: Skip ResetForwardInfo, ignoreWhileLocked is TRUE")
        End If
      Catch ex As Exception
        Log.Error("SetForwardInfo-Reset ERROR: {0}", ex.ToString)
      End Try
      Log.Trace("SetForwardInfo-Reset Done")
    Else
      Log.Trace("SetForwardInfo 1b")
      If Not String.IsNullOrEmpty(User.AltRecipient) Then
        Log.Trace("SetForwardInfo 2")
        ' Builds a second UserResource for the target, with its own session and an empty process
        ' id, and reads its out-of-office state; a target who is not Disabled and has a forwarding
        ' rule is reported in gSettings.ErrorMessages, otherwise only logged. A target that cannot
        ' be found is reported as well but does not stop the forwarding.
        If CheckHopsCount = True Then
          Log.Info("Check Hops Count")
          Dim dUser As OofUser = UserFromAnyWhere.Instance.GetUserBysAmAccountName(User.AltRecipient)
          If dUser Is Nothing Then
            gSettings.ErrorMessages.Add($"Failed to process user (SetForwardInfo1) {User.AltRecipient}: {"Can't Get user in any way"}")
          End If
          If Not dUser Is Nothing Then
            Dim dUserResource As New UserResource(dUser, "")
            dUser.OofSettings = dUserResource.GetOofSettings(False, gSettings.GlobalSettings)
            If dUser.OofSettings IsNot Nothing AndAlso dUser.OofSettings.State <> OutOfOfficeState.Disabled Then
              Dim fRule1 As Rule = dUserResource.cWS.GetForWardRuleAsRule()
              If fRule1 IsNot Nothing Then
                Log.Info("User: " & User.OurDisplayName & " forward to absent user: " & User.AltRecipient)
                gSettings.ErrorMessages.Add("User: " & User.OurDisplayName & " forward to absent user: " & User.AltRecipient)
              Else
                Log.Info("User: " & User.OurDisplayName & " forward to absent user: " & User.AltRecipient & " just for INFO, no forwardrule detect.")
              End If
            End If
          End If
        End If
        ' AD mode writes the recipient and the deliver flag through myADcontroller; nothing
        ' happens when AD is not connected or info carries no recipient.
        If cSettings.ForwardOverADOnly = True Then
          Log.Trace("SetForwardInfo 3a")
          If ADConnected = True Then
            If Not String.IsNullOrEmpty(info.AltRecipient) Then
              myADcontroller.SetForwardingAddressForUser(User, info.AltRecipient, info.DeliverAndRedirect)
            Else
              Log.Debug("info.altrecipient is empty.")
            End If
          End If
          Log.Trace("SetForwardInfo 4a")
        Else
          Log.Trace("SetForwardInfo 3b")
          Dim forwardRule As Rule = Nothing
          If User.fwdInfoOnly = False Then
            forwardRule = cWS.GetForWardRuleAsRule()
          End If
          ' CreateForwardRule throws when the alternate recipient's mail cannot be resolved;
          ' nothing here catches that, so the caller sees it before any rule is changed.
          Dim nRule As Rule = CreateForwardRule(info)
          If forwardRule IsNot Nothing Then
            ' Equal rules are left in place and only an info message is recorded, so repeated runs
            ' do not recreate the same rule.
            If CompareForwardRuleIsEqual(info, forwardRule, nRule) = False Then
              Dim resetForwardingFound As Boolean = False
              Try
                Log.Debug("SetForwardInfo-Reset 4b")
                If ignoreWhileLocked = False Then
                  ResetForwardInfo()
                Else
                  resetForwardingFound = True
                  Log.Debug("SetForwardInfo-Reset: Skip ResetForwardInfo, ignoreWhileLocked is TRUE")
                End If
              Catch ex As Exception
                Log.Error("SetForwardInfo-Reset ERROR: {0}", ex.ToString)
              End Try
              Log.Trace("SetForwardInfo-Reset Done")
              Log.Debug("SetForwardInfo Create Rule: " & cWS.ewsMailbox.EmailAddress)
              If resetForwardingFound = True Then
                ResetForwardInfo()
              End If
              cWS.ewsService.CreateRule(nRule, True)
            Else
              Dim sMailbox As String = "SetForwardInfo - Rule is same, continue! User: " & User.Mail
              Log.Info("SetForwardInfo - Rule is same, continue! User: " & User.Mail)

              gSettings.InfoMessages.Add(sMailbox)
            End If
          Else
            ' No forward Information got from user. reset all forward information!
            ' Reset forwarding
            Try
              Log.Debug("SetForwardInfo-Reset 4c")
              If ignoreWhileLocked = False Then
                ResetForwardInfo()
              Else
                Log.Debug("SetForwardInfo-Reset: Skip ResetForwardInfo, ignoreWhileLocked is TRUE")
              End If
            Catch ex As Exception
              Log.Error("SetForwardInfo-Reset ERROR: {0}", ex.ToString)
            End Try
            Log.Trace("SetForwardInfo-Reset Done")
            Log.Debug("SetForwardInfo 7b: Mailbox: " & cWS.ewsMailbox.EmailAddress)
            ' With no existing forwarding rule the new rule is created whether or not the reset
            ' ran.
            cWS.ewsService.CreateRule(nRule, True)
          End If
        End If
      Else
        ' No alternate recipient means forwarding is to be switched off, so only the reset runs.
        Try
          Log.Debug("SetForwardInfo-Reset 1")
          If ignoreWhileLocked = False Then
            ResetForwardInfo()
          Else
            Log.Debug("SetForwardInfo-Reset: Skip ResetForwardInfo, ignoreWhileLocked is TRUE")
          End If
        Catch ex As Exception
          Log.Error("SetForwardInfo-Reset ERROR: {0}", ex.ToString)
        End Try
        Log.Trace("SetForwardInfo-Reset Done")
      End If
    End If
    Log.Trace("SetForwardInfo 8 Exit")
  End Sub

  ''' <summary>
  ''' Builds, without sending it, the forwarding rule for User: forward as attachment, redirect or
  ''' plain forward to User.AltRecipientmail; deletion of the original when info.DeliverAndRedirect
  ''' is False; conditions from SentToOrCcMe, SentToMe and the out-of-office duration; exceptions
  ''' for private items, meeting requests, listed sender strings and mail sent to the target itself.
  ''' Each condition or exception block logs its own failure and the rule is still returned.
  ''' </summary>
  Private Function CreateForwardRule(info As ForwardInfo) As Rule
    ' Create rule
    Dim rule As New Rule() With {
        .DisplayName = "CI-Out-of-Office-Manager",
        .Actions = New RuleActions()
    }

    ' Unless the forward user is being deleted, a missing target mail is filled by looking up
    ' AltRecipient as an account name and storing the result on User; an unknown target throws and
    ' no rule is built.
    If DeleteForwardUser = False Then
      If String.IsNullOrEmpty(User.AltRecipientmail) = True Then
        Dim altUser As OofUser = UserFromAnyWhere.Instance.GetUserBysAmAccountName(User.AltRecipient)
        If altUser Is Nothing Then
          Throw New Exception($"Failed to process user (SetForwardInfo) {User.AltRecipient}: {"Can't Get user in any way"}")
        End If
        User.AltRecipientmail = altUser.Mail
      End If
    End If

    ' Set action
    Dim redirect As Boolean = RedirectInsteadOfForward
    ' The attachment setting wins over redirect and plain forward, and its recipient is added even
    ' when DeleteForwardUser is set.
    If gSettings.GlobalSettings.ForwardInRuleAsAttachent Then
      rule.Actions.ForwardAsAttachmentToRecipients.Add(New Mailbox(User.AltRecipientmail))
    Else
      If DeleteForwardUser = False Then
        If redirect Then
          rule.Actions.RedirectToRecipients.Add(New Mailbox(User.AltRecipientmail))
        Else
          rule.Actions.ForwardToRecipients.Add(New Mailbox(User.AltRecipientmail))
        End If
      End If
    End If

    ' Example: DeliverAndRedirect False adds the Delete action, so the original message is deleted
    ' once the rule has forwarded it.
    If info.DeliverAndRedirect = False Then
      rule.Actions.Delete = True
    End If


    ' Set conditions

    If SentToOrCcMe Then
      Try
        Log.Debug("SentToOrCcMe = TRUE")
        If rule.Conditions Is Nothing Then
          Log.Trace("SentToOrCcMe NEW")
          rule.Conditions = New RuleConditions()
        End If

        rule.Conditions.SentToOrCcMe = True
        Log.Trace("CONDITION SET SentToOrCcMe")
      Catch ex As Exception
        Log.Error("ERROR SentToOrCcMe: " & ex.Message)
      End Try
    End If

    If SentToMe Then
      Try
        Log.Debug("SentToMe = TRUE")
        If rule.Conditions Is Nothing Then
          Log.Trace("SentToMe NEW")
          rule.Conditions = New RuleConditions()
        End If

        Dim mailbox As Mailbox = New Mailbox()
        mailbox.EmailAddress = User.Mail
        rule.Conditions.SentToAddresses.Add(mailbox)
        Log.Trace("CONDITION SET SentToMe")
      Catch ex As Exception
        Log.Error("ERROR SentToOrCcMe: " & ex.Message)
      End Try

    End If

    ' Only the end of the out-of-office period goes into the date range; User.OofSettings has to
    ' be set before this call, since its Duration is read without a check.
    If User.OofSettings.Duration IsNot Nothing Then
      Try
        Log.Debug("DateRange")
        If rule.Conditions Is Nothing Then
          Log.Trace("DateRange NEW")
          rule.Conditions = New RuleConditions()
        End If
        Dim ruleDA As RulePredicateDateRange = New RulePredicateDateRange()
        ruleDA.EndDate = User.OofSettings.Duration.EndTime
        rule.Conditions.WithinDateRange = ruleDA
        Log.Trace("CONDITION SET DateRange")
      Catch ex As Exception
        Log.Error("ERROR DateRange: " & ex.Message)
      End Try
    End If


    If IgnorePrivate Then
      Try
        Log.Debug("IgnorePrivate = TRUE")
        If rule.Exceptions Is Nothing Then
          Log.Trace("IgnorePrivate NEW")
          rule.Exceptions = New RuleExceptions()
        End If

        rule.Exceptions.Sensitivity = Sensitivity.Private
        Log.Trace("CONDITION SET IgnorePrivate")
      Catch ex As Exception
        Log.Error("ERROR IgnorePrivate: " & ex.Message)
      End Try
    End If
    If IgnoreMeetingRequest Then
      Try
        Log.Debug("IgnoreCalendarEntry = TRUE")
        If rule.Exceptions Is Nothing Then
          Log.Trace("IgnoreCalendarEntry NEW")
          rule.Exceptions = New RuleExceptions()
        End If

        rule.Exceptions.IsMeetingRequest = True
        Log.Trace("CONDITION SET IgnoreCalendarEntry")
      Catch ex As Exception
        Log.Error("ERROR IgnoreCalendarEntry: " & ex.Message)
      End Try
    End If
    If (String.IsNullOrEmpty(ContainsSenderStrings) = False) Then
      Try
        Log.Debug("ContainsSenderStrings")
        If rule.Exceptions Is Nothing Then
          Log.Trace("ContainsSenderStrings EXCEPTION NEW")
          rule.Exceptions = New RuleExceptions()
        End If

        ' Split keeps empty parts: 'a;b' adds two strings, and 'a;;b' adds three, the middle one
        ' empty.
        Dim ContainsSenderStringsSplitted As String() = ContainsSenderStrings.Split(";"c)
        For i As Integer = 0 To ContainsSenderStringsSplitted.Length - 1
          rule.Exceptions.ContainsSenderStrings.Add(ContainsSenderStringsSplitted(i))
          Log.Trace("ContainsSenderStrings EXCEPTION ADDED: " & ContainsSenderStringsSplitted(i))
        Next
        Log.Trace("EXCEPTION SET ContainsSenderStrings")
      Catch ex As Exception
        Log.Error("ERROR ContainsSenderStrings: " & ex.Message)
      End Try
    End If

    Try
      Log.Debug("SendExceptDelegate = TRUE")
      If rule.Exceptions Is Nothing Then
        Log.Trace("SendExceptDelegate NEW")
        rule.Exceptions = New RuleExceptions()
      End If

      ' Always added, so mail that was sent to the forwarding target itself is excluded from the
      ' rule.
      rule.Exceptions.SentToAddresses.Add(New Mailbox(User.AltRecipientmail))
      Log.Trace("CONDITION SET SendExceptDelegate")
    Catch ex As Exception
      Log.Error("ERROR SendExceptDelegate: " & ex.Message)
    End Try

    rule.IsEnabled = True
    Return rule
  End Function

  ''' <summary>
  ''' Reports whether two rules match on the fields this class sets: the three recipient lists (same
  ''' order, addresses compared ignoring case), the Delete flag, SentToOrCcMe, SentToAddresses, the
  ''' date-range end, Sensitivity, IsMeetingRequest, the sender strings (exact case) and IsEnabled.
  ''' Other fields, such as DisplayName, are not compared, and any exception while reading a pair
  ''' counts as a difference. Example: lists ['A'] and ['a'] match, ['a','b'] and ['b','a'] do not.
  ''' </summary>
  Private Function CompareForwardRuleIsEqual(info As ForwardInfo, rule1 As Rule, rule2 As Rule) As Boolean
    If rule1 Is Nothing Then
      Return False
    End If
    If rule2 Is Nothing Then
      Return False
    End If
    If rule1.Actions Is Nothing AndAlso Not rule2 Is Nothing Then
      Return False
    End If
    If Not rule1.Actions Is Nothing Then
      If rule2.Actions Is Nothing Then
        Return False
      End If
      If rule1.Actions.ForwardAsAttachmentToRecipients.Count <> rule2.Actions.ForwardAsAttachmentToRecipients.Count Then
        Return False
      End If
      If rule1.Actions.ForwardAsAttachmentToRecipients.Count > 0 Then
        For i As Integer = 0 To rule1.Actions.ForwardAsAttachmentToRecipients.Count - 1
          Try
            Dim xMailbox As Mailbox = rule1.Actions.ForwardAsAttachmentToRecipients(i)
            Dim xMailbox2 As Mailbox = rule2.Actions.ForwardAsAttachmentToRecipients(i)
            If xMailbox.EmailAddress.ToLower() <> xMailbox2.EmailAddress.ToLower() Then
              Return False
            End If
          Catch generatedExceptionName As Exception
            Return False
          End Try
        Next
      End If
      If rule1.Actions.ForwardToRecipients.Count <> rule2.Actions.ForwardToRecipients.Count Then
        Return False
      End If
      If rule1.Actions.ForwardToRecipients.Count > 0 Then
        For i As Integer = 0 To rule1.Actions.ForwardToRecipients.Count - 1
          Try
            Dim xMailbox As Mailbox = rule1.Actions.ForwardToRecipients(i)
            Dim xMailbox2 As Mailbox = rule2.Actions.ForwardToRecipients(i)
            If xMailbox.EmailAddress.ToLower() <> xMailbox2.EmailAddress.ToLower() Then
              Return False
            End If
          Catch generatedExceptionName As Exception
            Return False
          End Try
        Next
      End If
      If rule1.Actions.RedirectToRecipients.Count <> rule2.Actions.RedirectToRecipients.Count Then
        Return False
      End If
      If rule1.Actions.RedirectToRecipients.Count > 0 Then
        For i As Integer = 0 To rule1.Actions.RedirectToRecipients.Count - 1
          Try
            Dim xMailbox As Mailbox = rule1.Actions.RedirectToRecipients(i)
            Dim xMailbox2 As Mailbox = rule2.Actions.RedirectToRecipients(i)
            If xMailbox.EmailAddress.ToLower() <> xMailbox2.EmailAddress.ToLower() Then
              Return False
            End If
          Catch generatedExceptionName As Exception
            Return False
          End Try
        Next
      End If
      If rule1.Actions.Delete <> rule2.Actions.Delete Then
        Return False
      End If
    End If
    If rule1.Conditions Is Nothing AndAlso Not rule2.Conditions Is Nothing Then
      Return False
    End If
    If Not rule1.Conditions Is Nothing Then
      If rule2.Conditions Is Nothing Then
        Return False
      End If
      If rule1.Conditions.SentToOrCcMe <> rule2.Conditions.SentToOrCcMe Then
        Return False
      End If
      If rule1.Conditions.SentToAddresses.Count <> rule2.Conditions.SentToAddresses.Count Then
        Return False
      End If
      If rule1.Conditions.SentToAddresses.Count > 0 Then
        For i As Integer = 0 To rule1.Conditions.SentToAddresses.Count - 1
          Try
            Dim xMailbox As Mailbox = rule1.Conditions.SentToAddresses(i)
            Dim xMailbox2 As Mailbox = rule2.Conditions.SentToAddresses(i)
            If xMailbox.EmailAddress.ToLower() <> xMailbox2.EmailAddress.ToLower() Then
              Return False
            End If
          Catch generatedExceptionName As Exception
            Return False
          End Try
        Next
      End If
      If rule1.Conditions.WithinDateRange Is Nothing AndAlso Not rule2.Conditions.WithinDateRange Is Nothing Then
        Return False
      End If
      If Not rule1.Conditions.WithinDateRange Is Nothing Then
        If rule2.Conditions.WithinDateRange Is Nothing Then
          Return False
        End If
        Try
          ' Both ends are moved to UTC first, so one instant stored as Local and as Utc compares
          ' equal; for example 10:00 Local at UTC+1 equals 09:00 Utc.
          Dim r1dtme As DateTime = rule1.Conditions.WithinDateRange.EndDate.ToUniversalTime()
          Dim r2dtme As DateTime = rule2.Conditions.WithinDateRange.EndDate.ToUniversalTime()
          If r1dtme <> r2dtme Then
            Return False
          End If
        Catch generatedExceptionName As Exception
          Return False
        End Try
      End If
    End If
    If Not rule1.Exceptions Is Nothing Then
      If rule2.Exceptions Is Nothing Then
        Return False
      End If
      If rule1.Exceptions.Sensitivity <> rule2.Exceptions.Sensitivity Then
        Return False
      End If
      If rule1.Exceptions.IsMeetingRequest <> rule2.Exceptions.IsMeetingRequest Then
        Return False
      End If
      If rule1.Exceptions.ContainsSenderStrings.Count <> rule2.Exceptions.ContainsSenderStrings.Count Then
        Return False
      End If
      If rule1.Exceptions.ContainsSenderStrings.Count > 0 Then
        For i As Integer = 0 To rule1.Exceptions.ContainsSenderStrings.Count - 1
          Try
            If rule1.Exceptions.ContainsSenderStrings(i) <> rule2.Exceptions.ContainsSenderStrings(i) Then
              Return False
            End If
          Catch generatedExceptionName As Exception
            Return False
          End Try
        Next
      End If
    End If

    If rule1.IsEnabled <> rule2.IsEnabled Then
      Return False
    End If

    Return True
  End Function

  ''' <summary>
  ''' Removes forwarding for User. In AD mode only the AD forwarding is reset, when AD is connected.
  ''' In rule mode the AD value is also reset when DeleteADForwardingToo is set; then a session is
  ''' opened and the forwarding rule deleted. Every error is logged and swallowed, so callers never
  ''' get an exception from here.
  ''' </summary>
  Public Sub ResetForwardInfo()
    Try
      If gSettings.GlobalSettings.ForwardOverADOnly = True Then
        If ADConnected = True Then
          myADcontroller.ResetForwardingAddressForUser(User)
        Else
          Log.Debug("ResetForwardInfo DeleteADForwardingToo AD NOT connected!")
        End If
      Else
        If ADConnected = True Then
          If gSettings.GlobalSettings.DeleteADForwardingToo = True Then
            myADcontroller.ResetForwardingAddressForUser(User)
          End If
        Else
          Log.Debug("ResetForwardInfo AD NOT connected!")
        End If
        If cWS Is Nothing Then
          cWS = New clsWebService(gSettings.GlobalSettings, False)
        End If

        If cWS.InitSession2010(User.Mail) = False Then
          Log.Error("ResetForwardInfo Can't InitSession: " & User.Mail)
          Exit Sub
        End If
        If Not User Is Nothing Then
          DeleteRule()
        End If
      End If
    Catch ex As Exception
      Log.Error(String.Format("ERROR ResetForwardInfo: {0}", ex.ToString))
    End Try
  End Sub

  ''' <summary>
  ''' Looks up the forwarding rule through the current session and deletes it by id; no rule means
  ''' nothing to do. Failures are logged and also added to gSettings.ErrorMessages with the user's
  ''' mail.
  ''' </summary>
  Private Function DeleteRule() As Boolean
    Try
      Log.Trace("DeleteRule Start")
      Dim rule As Rule = cWS.GetForWardRuleAsRule()
      Log.Trace("DeleteRule 1")
      If rule IsNot Nothing Then
        Log.Debug("DeleteRule 2")
        cWS.ewsService.DeleteRule(rule.Id)
        Log.Debug("DeleteDelegate 3")
      End If
    Catch exfr As Exception
      Dim ds As String = "DeleteRule Ex: " & User.Mail & " --- " & exfr.ToString
      Log.Error(ds)
      gSettings.ErrorMessages.Add(ds)
    End Try
    Log.Trace("DeleteRule end")
  End Function

  ''' <summary>
  ''' Clears every alternate-recipient field on User, the indexed slots 1 to 14 included, so a
  ''' template filled afterwards shows no earlier forwarding target.
  ''' </summary>
  Private Sub BlankValuesForForwarding()
    User.AltRecipient = String.Empty
    User.AltRecipientmail = String.Empty
    User.AltRecipienttelephoneNumber = String.Empty
    User.AltRecipientMobile = String.Empty
    User.AltRecipientfacsimileTelephoneNumber = String.Empty
    User.AltRecipienthomePhone = String.Empty
    User.altgivenName = String.Empty
    User.altsn = String.Empty
    User.altTitle = String.Empty
    User.altDisplayname = String.Empty
    User.altPhysicalDeliveryOfficeName = String.Empty
    For i As Integer = 1 To 14
      User(i) = String.Empty
    Next
  End Sub
  ''' <summary>
  ''' Fills User's alternate-recipient fields from the directory entry of info.AltRecipient, only
  ''' when forwarding is enabled. For one fixed mail domain a failed lookup is retried with the same
  ''' local part under a second fixed domain. If neither lookup finds a user, User keeps the values
  ''' it had.
  ''' </summary>
  Private Sub SetValuesForForwarding(info As ForwardInfo)
    If info.Enabled = True Then
      ' Lookup user
      Dim forwardingAddress As OofUser = UserFromAnyWhere.Instance.GetUserBysAmAccountName(info.AltRecipient)
      If forwardingAddress Is Nothing Then
        If info.AltRecipient.EndsWith("@customer-b.example") Then
          Dim s As String = info.AltRecipient
          ' Keeps the text before the first '@' and appends the second domain to it.
          Dim forwardingAdr As String = info.AltRecipient.Substring(0, info.AltRecipient.IndexOf("@"))
          forwardingAdr += "@customer-b-digital.example"
          forwardingAddress = UserFromAnyWhere.Instance.GetUserBysAmAccountName(forwardingAdr)
        End If
      End If
      If forwardingAddress IsNot Nothing Then
        User.AltRecipient = forwardingAddress.OurDisplayName
        User.AltRecipientmail = forwardingAddress.Mail
        User.AltRecipienttelephoneNumber = forwardingAddress.TelephoneNumber
        User.AltRecipientMobile = forwardingAddress.mobile
        User.AltRecipientfacsimileTelephoneNumber = forwardingAddress.FacsimileTelephoneNumber
        User.AltRecipienthomePhone = forwardingAddress.homePhone
        User.altgivenName = forwardingAddress.givenName
        User.altsn = forwardingAddress.sn
        User.altTitle = forwardingAddress.title
        User.altDisplayname = forwardingAddress.DisplayName
        User.altPhysicalDeliveryOfficeName = forwardingAddress.PhysicalDeliveryOfficeName
        For i As Integer = 1 To 14
          User(i) = forwardingAddress.xData(i)
        Next
      End If
    End If
  End Sub
  ''' <summary>
  ''' Finds the return date after an absence. Each pass looks for an appointment whose From equals
  ''' the current start or one of the Ddiff-1 days before it; a match moves the result to
  ''' AddWorkingDays of that appointment's end date with the time stripped (From is used when To is
  ''' earlier), and the next pass starts from there. It stops when a pass finds nothing or after 50
  ''' passes, returning the latest result.
  ''' </summary>
  Private Function CheckReturnDate(Appointments As List(Of UserPropertiesInfo), StartDate As Date, Ddiff As Integer, str_usr As String) As Date
    Dim tDate As Date = StartDate
    Dim iLoop As Integer = 0
    Do
      iLoop += 1
      Dim sCount As Integer = 0
      Dim checkDate As Date = StartDate
      For i = 0 To Appointments.Count - 1
        For c = 0 To Ddiff - 1
          ' Exact equality, time of day included. Example: a start on the 10th with Ddiff 3 checks
          ' the 10th, 9th and 8th, so an absence that begins on the 8th is chained on.
          If Appointments(i).From = checkDate.AddDays(0 - c) Then
            sCount += 1
            Dim hDate As Date = Nothing
            If Appointments(i).To < Appointments(i).From Then
              hDate = Appointments(i).From
            Else
              hDate = Appointments(i).To
            End If
            hDate = DateSerial(hDate.Year, hDate.Month, hDate.Day)
            ' When several appointments match in one pass, the last one in list order sets tDate.
            tDate = AddWorkingDays(hDate, 1)
            Exit For
          End If
        Next
      Next
      If iLoop = 50 Then
        ' Not gelückt, try next loop
        Log.Debug("CheckReturnDate: Exit Loop")
        Return tDate
      End If
      If sCount = 0 Then
        ' OK, check, no more appointments!
        Return tDate
      End If
      StartDate = tDate
    Loop

  End Function

  ''' <summary>
  ''' Extends an absence end over adjoining absences. Each pass covers the days from the day after
  ''' StartDate up to AddWorkingDays(StartDate, 1); an appointment starting exactly on one of them
  ''' moves the end to that appointment's To (or From when To is earlier), time kept, and the next
  ''' pass continues from there. It stops on a pass without a match or after 50 passes.
  ''' </summary>
  Private Function CheckUntilDate(Appointments As List(Of UserPropertiesInfo), StartDate As Date, str_usr As String) As Date
    Dim tDate As Date = StartDate
    Dim iLoop As Integer = 0
    Do
      iLoop += 1
      Dim sCount As Integer = 0
      Dim checkDate As Date = AddWorkingDays(StartDate, 1)
      ' Example: if AddWorkingDays returns the 10th for the 7th, Ddiff is 3 and the days checked
      ' are the 10th, 9th and 8th.
      Dim Ddiff As Integer = DateDiff(DateInterval.Day, StartDate, checkDate)
      For i = 0 To Appointments.Count - 1
        For c = 0 To Ddiff - 1
          If Appointments(i).From = checkDate.AddDays(0 - c) Then
            sCount += 1
            If Appointments(i).To < Appointments(i).From Then
              tDate = Appointments(i).From
            Else
              tDate = Appointments(i).To
            End If
            Exit For
          End If
        Next
      Next

      If iLoop = 50 Then
        ' Not gelückt, try next loop
        Log.Debug("CheckUntilDate: Exit Loop")
        Return tDate
      End If
      If sCount = 0 Then
        ' OK, check, no more appointments!
        Return tDate
      End If
      StartDate = tDate
    Loop
  End Function

  ''' <summary>
  ''' Opens a session for User.Mail and returns the HTML signature from smail's OWA options, or an
  ''' empty string when there are none. A failed session or an exception returns Nothing, since no
  ''' value is set on those paths.
  ''' </summary>
  Public Function GetOwaSignature(smail As String) As String
    Try
      If cWS Is Nothing Then
        cWS = New clsWebService(gSettings.GlobalSettings, False)
      End If
      If cWS.InitSession2010(User.Mail) = False Then
        Exit Function
      End If

      Dim options As OwaOptions = GetOptionsFromMailbox(smail)
      If options IsNot Nothing Then
        Return options.SignatureHtml
      End If
      Return String.Empty
    Catch ex As Exception
      Log.Error("ERROR GetOwaSignature: " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Fills a reply template for User. It sets the forwarding fields, the absence dates (the end
  ''' extended by CheckUntilDate, a single oofAt when start and end are equal), the forwarding
  ''' notice text and the return date from CheckReturnDate. It then maps two parameter markers onto
  ''' ##empty, decides between HTML and text, applies the group and variable helpers to User, runs
  ''' the matching replacement and finishes with MakeReplacementsAfterConvert, using STemplateName
  ''' as the file name.
  ''' </summary>
  Public Function ReplaceTextVariables(STemplateName As String, source As String, Appointments As List(Of UserPropertiesInfo), forwardInfo As ForwardInfo, AInfo As UserPropertiesInfo,
                                       MessageIsForExternal As Boolean, cSettings As Settings) As String
    If (forwardInfo.Enabled = True) Then
      SetValuesForForwarding(forwardInfo)
    Else
      BlankValuesForForwarding()
    End If

    'Date
    User.oofFrom = AInfo.From.ToString()
    User.oofTo = AInfo.To.ToString()

    User.oofTimeFrom = AInfo.TFrom
    User.oofTimeTo = AInfo.TTo
    ' The plain end date just set is replaced by the end extended over adjoining absences.
    User.oofTo = CheckUntilDate(Appointments, AInfo.To, User.Login).ToString()

    User.personalInfo = AInfo.NoteXtnd
    Try
      ' Both values are parsed back with CDate; equal dates collapse into oofAt and clear the from
      ' and to values. If parsing fails the strings are compared instead, with the same outcome on
      ' a match.
      If (CDate(User.oofFrom) = CDate(User.oofTo)) Then
        User.oofAt = User.oofTo
        User.oofFrom = ""
        User.oofTo = ""
      Else
        User.oofAt = ""
      End If
    Catch
      If (User.oofFrom = User.oofTo) Then
        User.oofAt = User.oofTo
        User.oofFrom = ""
        User.oofTo = ""
      Else
        User.oofAt = ""
      End If
    End Try


    ' The forwarding notice is left empty only when forwarding is enabled and not info-only;
    ' info-only and disabled forwarding both get the standard texts.
    If forwardInfo.Enabled Then
      str_isMailForward = ""
      str_isMailForwardOL = ""
      If forwardInfo.InfoOnly = True Then
        str_isMailForward = str_isMailForwardStandard
        str_isMailForwardOL = str_isMailForwardStandardOL
      Else
        str_isMailForward = ""
        str_isMailForwardOL = ""
      End If
    Else
      str_isMailForward = str_isMailForwardStandard
      str_isMailForwardOL = str_isMailForwardStandardOL
    End If

    Dim toDate As Date = AInfo.To
    ' The time is stripped before a working day is added; Ddiff counts the calendar days between
    ' the end date and that working day, so CheckReturnDate also looks back over them for absences
    ' starting there.
    toDate = DateSerial(toDate.Year, toDate.Month, toDate.Day)
    Dim tDate As Date = AddWorkingDays(toDate, 1)

    Dim Ddiff As Long = DateDiff(DateInterval.Day, toDate, tDate)
    tDate = CheckReturnDate(Appointments, tDate, Ddiff, User.Login)

    User.oofBack = tDate

    Dim clsReplacement As New clsOoFReplacement()
    ' Both markers are mapped onto ##empty, which is handed to ReplaceByType after the
    ' replacement.
    source = source.Replace("##NoForwardRequired", "##empty")
    source = source.Replace("[##OOFParameter", "##empty")
    ' Unlike getOofMessageRepresentation, every marker is tested in lower case and '<br>' is not
    ' among them, so 'Hi<br>there' is filled as text here.
    Dim bIsHTML As Boolean = False
    If source.ToLower().IndexOf("<body") > -1 Then
      bIsHTML = True
    End If
    If bIsHTML = False Then
      If source.ToLower().IndexOf("<div>") > -1 Then
        bIsHTML = True
      End If
    End If
    If bIsHTML = False Then
      If source.ToLower().IndexOf("<br />") > -1 Then
        bIsHTML = True
      End If
    End If
    If bIsHTML = False Then
      If source.ToLower().IndexOf("<font>") > -1 Then
        bIsHTML = True
      End If
    End If
    ' Both helpers return the OofUser to keep, so User is reassigned from their results.
    User = clsReplacements.AutoAddGroupAtRuntime(User, CISignSettings)
    User = clsReplacements.ReplaceInVariable(User, CISignSettings)
    If bIsHTML = True Then
      Dim g1 = clsReplacement.ReplaceHTMVariable(User, source, MessageIsForExternal, cSettings)
      g1 = MakeReplacementsAfterConvert(myFormat.htm, STemplateName, g1, User, CISignSettings)
      Return g1
    Else
      Dim g2 = clsReplacement.ReplaceTxTVariable(User, source, MessageIsForExternal, cSettings)
      g2 = MakeReplacementsAfterConvert(myFormat.txt, STemplateName, g2, User, CISignSettings)
      Return g2
    End If
  End Function

  Private Function MakeReplacementsBevoreConvert(myExtension As myFormat, FilenameSave As String, g As String, cUser As OofUser, mySettings As clsCISignSettings) As String
    Dim filename As String
    filename = FilenameSave.Substring(FilenameSave.LastIndexOf("\") + 1)
    If filename.Contains(".") Then
      filename = filename.Substring(0, filename.LastIndexOf("."))
    End If

    If myExtension = myFormat.htm Then
      ' Internal UTF problem
      g = g.Replace("&szlig;", "ß").Replace("&auml;", "ä").Replace("&Auml;", "Ä").Replace("&ouml;", "ö").Replace("&Ouml;", "Ö").Replace("&uuml;", "ü").Replace("&Uuml;", "Ü")
      g = g.Replace("&#223;", "ß").Replace("&#228;", "ä").Replace("&#196;", "Ä").Replace("&#246;", "ö").Replace("&#214;", "Ö").Replace("&#252;", "ü").Replace("&#220;", "Ü")
    End If

    ' right to 
    Try
      Dim r2c1 = filename.Substring(filename.Length - 2, 2)
      g = Replace(g, "@@r2cOfFile ", r2c1)
      g = Replace(g, "@@r2cOfFile", r2c1)
    Catch ex As Exception
      Log.Debug("ERROR r2c EX: " & ex.ToString)
      g = Replace(g, "@@r2cOfFile", "")
    End Try

    ' left to
    Try
      Dim l2c1 = filename.Substring(0, 2)
      g = Replace(g, "@@l2cOfFile ", l2c1)
      g = Replace(g, "@@l2cOfFile", l2c1)
    Catch ex As Exception
      Log.Debug("ERROR l2c EX: " & ex.ToString)
      g = Replace(g, "@@l2cOfFile", "")
    End Try

    Dim xps As String = filename
    Dim xpc As String = filename
    Dim xpe As String = filename

    ' Rule xPsOfFile
    Try
      Dim iStart As Integer = xps.IndexOf(mySettings.INI_SepStart)
      If iStart > -1 Then
        xps = xps.Substring(0, iStart)
        g = Replace(g, "@@xPsOfFile ", xps)
        g = Replace(g, "@@xPsOfFile", xps)
      Else
        g = Replace(g, "@@xPsOfFile", "")
      End If
    Catch ex As Exception
      Log.Debug("ERROR xPsOfFile EX: " & ex.ToString)
      g = Replace(g, "@@xPsOfFile", "")
    End Try

    ' Rule xPcOfFile 
    Try
      Dim iStart As Integer = xpc.IndexOf(mySettings.INI_SepMidS)
      If iStart > -1 Then
        ' Substring starts one character after the separator's position, so each separator is
        ' taken as a single character.
        xpc = xpc.Substring(iStart + 1)
        Dim iEnd As Integer = xpc.IndexOf(mySettings.INI_SepMidE)
        If iEnd > -1 Then
          xpc = xpc.Substring(0, iEnd)
          g = Replace(g, "@@xPcOfFile ", xpc)
          g = Replace(g, "@@xPcOfFile", xpc)
        Else
          g = Replace(g, "@@xPcOfFile", "")
        End If
      Else
        g = Replace(g, "@@xPcOfFile", "")
      End If
    Catch ex As Exception
      Log.Debug("ERROR xPcOfFile EX: " & ex.ToString)
      g = Replace(g, "@@xPcOfFile", "")
    End Try

    ' Rule xPeOfFile
    Try
      Dim iStart As Integer = xpe.LastIndexOf(mySettings.INI_SepEnd)
      If iStart > -1 Then
        xpe = xpe.Substring(iStart + 1)
        g = Replace(g, "@@xPeOfFile ", xpe)
        g = Replace(g, "@@xPeOfFile", xpe)
      Else
        g = Replace(g, "@@xPeOfFile", "")
      End If
    Catch ex As Exception
      Log.Debug("ERROR xPeOfFile EX: " & ex.ToString)
      g = Replace(g, "@@xPeOfFile", "")
    End Try

    ' The clsReplacements steps run in this order on the text already replaced above.
    g = clsReplacements.ReplaceByRbCfG(g, filename, cUser, Nothing, mySettings)

    g = clsReplacements.ReplaceFormatRbc(g, filename, CType(myExtension, clsReplacements.myFormat), cUser, mySettings)

    g = clsReplacements.DeleteIfEmpty(g, cUser, mySettings)
    g = clsReplacements.ReplaceByMemberOrOU(g, cUser, mySettings)

    g = clsReplacements.ReplaceByDate(g, String.Empty, cUser, mySettings)

    Return g
  End Function

  Private Function MakeReplacementsAfterConvert(myExtension As myFormat, FilenameSave As String, g As String, cUser As OofUser, mySettings As clsCISignSettings) As String
    Try
      Dim filename As String
      filename = FilenameSave.Substring(FilenameSave.LastIndexOf("\") + 1)
      filename = filename.Substring(0, filename.LastIndexOf("."))

      If myExtension = myFormat.htm Then
        ' Internal UTF problem
        g = g.Replace("&szlig;", "ß").Replace("&auml;", "ä").Replace("&Auml;", "Ä").Replace("&ouml;", "ö").Replace("&Ouml;", "Ö").Replace("&uuml;", "ü").Replace("&Uuml;", "Ü")
        g = g.Replace("&#223;", "ß").Replace("&#228;", "ä").Replace("&#196;", "Ä").Replace("&#246;", "ö").Replace("&#214;", "Ö").Replace("&#252;", "ü").Replace("&#220;", "Ü")
      End If

      ' right to 
      Try
        ' These are the last two characters of the file name; with "AB_Sales-DE" that is "DE". A
        ' name shorter than two characters removes the placeholder. The form with a
        ' trailing space is replaced first, so the space after the placeholder goes with it.
        Dim r2c1 = filename.Substring(filename.Length - 2, 2)
        g = Replace(g, "@@r2cOfFile ", r2c1)
        g = Replace(g, "@@r2cOfFile", r2c1)
      Catch ex As Exception
        Log.Debug("ERROR r2c EX: " & ex.ToString)
        g = Replace(g, "@@r2cOfFile", "")
      End Try

      ' left to
      Try
        Dim l2c1 = filename.Substring(0, 2)
        g = Replace(g, "@@l2cOfFile ", l2c1)
        g = Replace(g, "@@l2cOfFile", l2c1)
      Catch ex As Exception
        Log.Debug("ERROR l2c EX: " & ex.ToString)
        g = Replace(g, "@@l2cOfFile", "")
      End Try

      Dim xps As String = filename
      Dim xpc As String = filename
      Dim xpe As String = filename

      ' Rule xPsOfFile
      Try
        ' IndexOf finds the first separator, so 'AB_Sales_DE' with '_' gives 'AB'.
        Dim iStart As Integer = xps.IndexOf(mySettings.INI_SepStart)
        If iStart > -1 Then
          xps = xps.Substring(0, iStart)
          g = Replace(g, "@@xPsOfFile ", xps)
          g = Replace(g, "@@xPsOfFile", xps)
        Else
          g = Replace(g, "@@xPsOfFile", "")
        End If
      Catch ex As Exception
        Log.Debug("ERROR xPsOfFile EX: " & ex.ToString)
        g = Replace(g, "@@xPsOfFile", "")
      End Try

      ' Rule xPcOfFile 
      Try
        Dim iStart As Integer = xpc.IndexOf(mySettings.INI_SepMidS)
        If iStart > -1 Then
          xpc = xpc.Substring(iStart + 1)
          Dim iEnd As Integer = xpc.IndexOf(mySettings.INI_SepMidE)
          If iEnd > -1 Then
            xpc = xpc.Substring(0, iEnd)
            g = Replace(g, "@@xPcOfFile ", xpc)
            g = Replace(g, "@@xPcOfFile", xpc)
          Else
            g = Replace(g, "@@xPcOfFile", "")
          End If
        Else
          g = Replace(g, "@@xPcOfFile", "")
        End If
      Catch ex As Exception
        Log.Debug("ERROR xPcOfFile EX: " & ex.ToString)
        g = Replace(g, "@@xPcOfFile", "")
      End Try

      ' Rule xPeOfFile
      Try
        ' LastIndexOf takes the last separator, so 'AB-Sales-DE' with '-' gives 'DE'.
        Dim iStart As Integer = xpe.LastIndexOf(mySettings.INI_SepEnd)
        If iStart > -1 Then
          xpe = xpe.Substring(iStart + 1)
          g = Replace(g, "@@xPeOfFile ", xpe)
          g = Replace(g, "@@xPeOfFile", xpe)
        Else
          g = Replace(g, "@@xPeOfFile", "")
        End If
      Catch ex As Exception
        Log.Debug("ERROR xPeOfFile EX: " & ex.ToString)
        g = Replace(g, "@@xPeOfFile", "")
      End Try

      g = clsReplacements.ReplaceByRACfG(g, filename, cUser, mySettings)

      g = clsReplacements.ReplaceFormatRac(g, filename, CType(myExtension, clsReplacements.myFormat), cUser, mySettings)

      If (myExtension = myFormat.txt) Then
        ' Repeats until no '@@Fill(' is left, so each ReplaceFillVarInTXT call has to remove at
        ' least one.
        While (InStr(g, "@@Fill(") > 0)
          g = clsReplacements.ReplaceFillVarInTXT(g)
        End While
      End If
      g = Replace(g, "@@empty ", "")
      g = Replace(g, "@@empty", "")
      g = clsReplacements.ReplaceByType(CType(myExtension, clsReplacements.myFormat), g, "##empty")

      If (myExtension = myFormat.htm) Then
        ' Internal UTF problem
        g = g.Replace("ß", "&szlig;").Replace("ä", "&auml;").Replace("Ä", "&Auml;").Replace("ö", "&ouml;").Replace("Ö", "&Ouml;").Replace("ü", "&uuml;").Replace("Ü", "&Uuml;")
        If filename.StartsWith("__") Then
        End If
      End If

    Catch ex As Exception
      Log.Debug("Error EditFile: " & FilenameSave & " " & ex.Message)
    End Try

    Return g
  End Function


  ''' <summary>
  ''' Walks the folder tree below folderId depth first, adding each folder to foldersTable and
  ''' descending only into folders that report subfolders; one FindFolder request is made per folder
  ''' searched.
  ''' </summary>
  Protected Sub SearchFolderStructure(folderId As FolderId)
    Dim findFolderResponse As FindFolderResponse =
        cWS.myServiceService.FindFolder(folderId, FolderPropertyPath.AllPropertyPaths)
    For i = 0 To findFolderResponse.Folders.Count - 1
      Dim folder As Folder = findFolderResponse.Folders(i)
      foldersTable.Add(folder.FolderId.Id, folder)
      Log.Trace(folder.DisplayName)
      If folder.HasSubFolders Then
        SearchFolderStructure(folder.FolderId)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Same walk as SearchFolderStructure but into the Shared folderTable; callers run it only while
  ''' that table is empty, because Add throws on an id already present.
  ''' </summary>
  Private Sub SearchPublicFolder(folderId As FolderId)
    Dim findFolderResponse As FindFolderResponse =
        cWS.myServiceService.FindFolder(folderId, FolderPropertyPath.AllPropertyPaths)
    For i = 0 To findFolderResponse.Folders.Count - 1
      Dim folder As Folder = findFolderResponse.Folders(i)
      folderTable.Add(folder.FolderId.Id, folder)
      If folder.HasSubFolders Then
        SearchPublicFolder(folder.FolderId)
      End If
    Next
  End Sub


  ''' <summary>
  ''' Builds a '/'-separated path by prepending parents found in folderTable, stopping at the first
  ''' parent not cached. Example: 'Team', whose parent 'Absences' is cached and whose grandparent is
  ''' not, gives '/Absences/Team'.
  ''' </summary>
  Private Shared Function GetFolderPath(folder As Folder) As String
    Dim fullPath As String = ""
    fullPath = fullPath & "/" & folder.DisplayName
    Dim parentFolderId As String = folder.ParentId.Id
    If folderTable(parentFolderId) IsNot Nothing Then
      Dim parentFolder As Folder = CType(folderTable(parentFolderId), Folder)
      Return GetFolderPath(parentFolder) & fullPath
    End If
    Return fullPath
  End Function

  ''' <summary>
  ''' Creates an out-of-office appointment tagged with databaseID. With
  ''' PublicFolderIsRessourceMailbox the work goes to DateToLocalFolder2010 for that mailbox;
  ''' otherwise the service-mailbox session looks for a public folder whose display name matches the
  ''' PublicFolder setting, ignoring case, first among the top-level folders and then in the cached
  ''' full tree. Nothing is created when databaseID is empty, the session fails or no folder
  ''' matches.
  ''' </summary>
  Public Sub DateToPublicFolder2010(databaseID As String, sTartdate As Date, eNddate As Date, sUbject As String, OutOfOffice As Boolean, recurrence As Independentsoft.Exchange.Recurrence, sTimezoneId As String)
    Log.Debug("DateToPublicFolder2010: START")
    If String.IsNullOrEmpty(databaseID) Then
      Log.Debug("DateToPublicFolder2010: DatabaseID is empty. EXIT.")
      Exit Sub
    End If
    If gSettings.GlobalSettings.PublicFolderIsRessourceMailbox Then
      Dim ressourceMailbox As String = gSettings.GlobalSettings.PublicFolder
      Log.Debug("DateToPublicFolder2010 RMailBox: " & ressourceMailbox)
      DateToLocalFolder2010(ressourceMailbox, databaseID, sTartdate, eNddate, sUbject, "", OutOfOffice, recurrence, sTimezoneId)
      Log.Debug("DateToPublicFolder2010 EXIT RMailBox")
      Exit Sub
    End If
    If cWS Is Nothing Then
      cWS = New clsWebService(gSettings.GlobalSettings, False)
    End If
    If cWS.InitServiceMailbox() = True Then
      Dim findFolderResponse As FindFolderResponse = cWS.myServiceService.FindFolder(StandardFolder.PublicFoldersRoot)

      Dim publicFolder As Folder = Nothing
      Dim folderFound As Boolean = False
      For i As Integer = 0 To findFolderResponse.Folders.Count - 1
        publicFolder = findFolderResponse.Folders(i)
        Log.Debug("DateToPublicFolder2010: Search: " & publicFolder.ToString() & " Found: " & findFolderResponse.Folders(i).ToString())
        If (publicFolder.DisplayName.ToLower() = gSettings.GlobalSettings.PublicFolder.ToLower()) Then
          folderFound = True
          Exit For
        End If
      Next
      If folderFound = False Then
        Dim folderPub = cWS.myServiceService.GetFolder(StandardFolder.PublicFoldersRoot)
        ' The full tree is walked only once per process, while the Shared table is still empty.
        If folderTable.Count = 0 Then
          SearchPublicFolder(folderPub.FolderId)
        End If
        For Each key As String In folderTable.Keys
          Dim folder As Folder = CType(folderTable(key), Folder)
          If (folder.DisplayName.ToLower() = gSettings.GlobalSettings.PublicFolder.ToLower()) Then
            publicFolder = folder
            folderFound = True
            Exit For
          End If
        Next
      End If

      If folderFound = False Then
        Log.Error("- DateToPublicFolder2010 - Public Folder 2010 not found")
        Exit Sub
      End If

      Log.Debug("DateToPublicFolder2010: 1 = " & sUbject)
      Dim appointment As New Appointment() With {.Subject = sUbject, .Body = New Body(sUbject & " --- Start: " & sTartdate & " --- Ende: " & eNddate)}


      Log.Debug("DateToPublicFolder2010: 2")
      appointment.IsAllDayEvent = False
      ' Start and end are taken as wall-clock times in sTimezoneId and converted below to this
      ' machine's local time.
      appointment.StartTime = sTartdate
      appointment.EndTime = eNddate

      Dim tz As TimeZoneDefinition = Nothing
      Try
        Try
          If String.IsNullOrEmpty(sTimezoneId) = True Then
            sTimezoneId = "W. Europe Standard Time"
          End If

          Log.Debug("UserResource->DateToPublicFolder2010 GetTimezoneDefinition for: " & sTimezoneId)
          ' The definition comes from the service; when it reports a different id, that id is used
          ' for the conversion that follows.
          tz = cWS.GetTimeZoneDefinitionFromId(sTimezoneId)
          If (tz IsNot Nothing) Then
            appointment.StartTimeZone = tz
            appointment.EndTimeZone = tz
            If sTimezoneId <> appointment.StartTimeZone.Id Then
              sTimezoneId = appointment.StartTimeZone.Id
            End If
          End If

        Catch ext1 As Exception
          Log.Error("Timezone ServiceAppointmentCreate: " & ext1.ToString)
        End Try
      Catch ex As Exception
        Log.Error("DateToPublicFolder2010 tz1: " & ex.ToString)
      End Try

      If (tz IsNot Nothing) Then
        Dim oldStartDate As DateTime = appointment.StartTime
        Dim oldEndDate As DateTime = appointment.EndTime
        Try
          ' Example: 09:00 in a zone at UTC+1 becomes 08:00 on a machine running at UTC. A failing
          ' conversion, such as an id unknown to the system, restores the times as given.
          Dim appointmentTimezone As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(sTimezoneId)
          If (TimeZoneInfo.Local.Id <> appointmentTimezone.Id) Then
            Dim appStartDateTime As DateTime = DateTime.SpecifyKind(appointment.StartTime, DateTimeKind.Unspecified)
            appStartDateTime = TimeZoneInfo.ConvertTime(appStartDateTime, appointmentTimezone, TimeZoneInfo.Local)
            Dim appEndDateTime As DateTime = DateTime.SpecifyKind(appointment.EndTime, DateTimeKind.Unspecified)
            appEndDateTime = TimeZoneInfo.ConvertTime(appEndDateTime, appointmentTimezone, TimeZoneInfo.Local)

            appointment.StartTime = appStartDateTime
            appointment.EndTime = appEndDateTime
          End If
        Catch ex As Exception
          Log.Debug("clsWebService->ServiceAppointmentCreate: " _
                              & "ERROR converting times from appointment timezone to local timezone. " & ex.Message)
          appointment.StartTime = oldStartDate
          appointment.EndTime = oldEndDate
        End Try
      End If

      If (OutOfOffice = True) Then
        Log.Debug("DateToLocalFolder2010: 3a")
        appointment.IsAllDayEvent = True
        ' An absence ending on a Friday thus becomes an all-day event ending on Saturday, so the
        ' Friday itself is covered.
        appointment.EndTime = appointment.EndTime.AddDays(1)
      End If
      If (recurrence IsNot Nothing) Then
        appointment.Recurrence = recurrence
      End If
      Log.Debug("DateToPublicFolder2010: 5")
      appointment.MeetingStatus = MeetingStatus.Provisional
      Log.Debug("DateToPublicFolder2010: 6")
      appointment.BusyStatus = BusyStatus.OutOfOffice

      Log.Debug("DateToPublicFolder2010: 7")
      Try
        Dim CategoryList As List(Of String) = Nothing
        If CategoryList IsNot Nothing Then
          For ip As Integer = 0 To CategoryList.Count - 1
            Dim SearchCatSplitted As String() = CategoryList(ip).Split(";"c)
            If SearchCatSplitted.Length = 1 Then
              ReDim Preserve SearchCatSplitted(1)
              SearchCatSplitted(1) = String.Empty
            End If

            Dim CatStringSplitted_SUB As String() = sUbject.Split("["c)
            Dim CatSubjectShort As String = CatStringSplitted_SUB(CatStringSplitted_SUB.Length - 1).Replace("]", "")
            If SearchCatSplitted(0) = CatSubjectShort Then
              If Not String.IsNullOrEmpty(SearchCatSplitted(1)) Then
                appointment.Categories.Add(SearchCatSplitted(1))
                Log.Debug("DateToLocalFolder2010: Category added: " & SearchCatSplitted(1))
                Exit For
              End If
            End If
          Next
        End If
      Catch ex As Exception
        Log.Debug("DateToLocalFolder2010: Category EX: " & ex.Message)
      End Try


      Log.Debug("DateToPublicFolder2010: 8")
      Dim extendedPropertyDefinitionVis As PropertyName
      ' The 'id' string property in the PublicStrings set carries databaseID; the delete methods
      ' search for exactly this property, so its name and set must stay the same in both places.
      extendedPropertyDefinitionVis = New PropertyName("id", StandardPropertySet.PublicStrings, MapiPropertyType.String)

      Log.Debug("DateToPublicFolder2010: 9")
      Dim extendedPropertyVis As New ExtendedProperty(extendedPropertyDefinitionVis, databaseID)

      Log.Debug("DateToPublicFolder2010: 10")
      appointment.ExtendedProperties.Add(extendedPropertyVis)

      Log.Debug("DateToPublicFolder2010: 11")
      Dim itemdata As Independentsoft.Exchange.ItemId
      itemdata = cWS.myServiceService.CreateItem(appointment, publicFolder.FolderId)

      Log.Debug("DateToPublicFolder2010: 12")
    End If
  End Sub
  ''' <summary>
  ''' Creates the same tagged out-of-office appointment in a calendar. An empty RessourceMailbox
  ''' means the selected user's calendar and session; otherwise the calendar of the mailbox named by
  ''' the PublicFolder setting is used and the parameter only chooses the session that is opened.
  ''' Creation errors are only logged.
  ''' </summary>
  Public Sub DateToLocalFolder2010(RessourceMailbox As String, databaseID As String, sTartdate As Date, eNddate As Date, sUbject As String, bOdy As String, OutOfOffice As Boolean, recurrence As Independentsoft.Exchange.Recurrence, sTimezoneId As String)
    Log.Debug("DateToLocalFolder2010: START")
    If String.IsNullOrEmpty(databaseID) Then
      Log.Debug("DateToLocalFolder2010: DatabaseID is empty. EXIT.")
      Exit Sub
    End If
    Dim appointment As New Appointment
    Dim folderId As StandardFolderId
    If String.IsNullOrEmpty(RessourceMailbox) Then
      RessourceMailbox = gSettings.mySelected_user.Mail
      _ewsRessource = New Mailbox(gSettings.mySelected_user.Mail)
      folderId = New StandardFolderId(StandardFolder.Calendar, _ewsRessource)
    Else
      _ewsRessource = New Mailbox(gSettings.GlobalSettings.PublicFolder)

      Log.Debug("--> Service-Ressource UserView: " & _ewsRessource.EmailAddress)
      folderId = New StandardFolderId(StandardFolder.Calendar, _ewsRessource)
    End If

    Log.Debug("DateToLocalFolder2010: 1 = " & sUbject)
    appointment.Subject = sUbject
    appointment.Body = New Body(sUbject & " --- Start: " & sTartdate & " --- Ende: " & eNddate)

    Log.Debug("DateToLocalFolder2010: 2 = " & bOdy)
    appointment.IsAllDayEvent = False
    appointment.StartTime = sTartdate
    appointment.EndTime = eNddate

    Dim tz As TimeZoneDefinition = Nothing
    Try
      If String.IsNullOrEmpty(sTimezoneId) = True Then
        sTimezoneId = "W. Europe Standard Time"
      End If

      Dim myServiceServer As String = gSettings.GlobalSettings.ExchangeServer
      If Not String.IsNullOrEmpty(OtherServer) Then
        myServiceServer = OtherServer
      End If

      ' Matched by exact id against the time zones cached in gSettings; with no match no zone is
      ' set and the times are used as given.
      For Each Ty As TimeZoneDefinition In gSettings.ewsServiceServerTimezones
        If Ty.Id = sTimezoneId Then
          tz = Ty
          Log.Debug("Timezone: " & tz.Id)
          Exit For
        End If
      Next

      If (tz IsNot Nothing) Then
        appointment.StartTimeZone = tz
        appointment.EndTimeZone = tz
        If sTimezoneId <> appointment.StartTimeZone.Id Then
          sTimezoneId = appointment.StartTimeZone.Id
        End If
      End If

    Catch ext1 As Exception
      Log.Error("Timezone ServiceAppointmentCreate: " & ext1.ToString)
    End Try

    If (tz IsNot Nothing) Then
      Dim oldStartDate As DateTime = appointment.StartTime
      Dim oldEndDate As DateTime = appointment.EndTime
      Try
        Dim appointmentTimezone As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById(sTimezoneId)
        If (TimeZoneInfo.Local.Id <> appointmentTimezone.Id) Then
          Dim appStartDateTime As DateTime = DateTime.SpecifyKind(appointment.StartTime, DateTimeKind.Unspecified)
          appStartDateTime = TimeZoneInfo.ConvertTime(appStartDateTime, appointmentTimezone, TimeZoneInfo.Local)
          Dim appEndDateTime As DateTime = DateTime.SpecifyKind(appointment.EndTime, DateTimeKind.Unspecified)
          appEndDateTime = TimeZoneInfo.ConvertTime(appEndDateTime, appointmentTimezone, TimeZoneInfo.Local)

          appointment.StartTime = appStartDateTime
          appointment.EndTime = appEndDateTime
        End If
      Catch ex As Exception
        Log.Debug("clsWebService->ServiceAppointmentCreate: " _
                            & "ERROR converting times from appointment timezone to local timezone. " & ex.Message)
        appointment.StartTime = oldStartDate
        appointment.EndTime = oldEndDate
      End Try
    End If

    If (OutOfOffice = True) Then
      Log.Debug("DateToLocalFolder2010: AlldayEvent")
      appointment.IsAllDayEvent = True
      ' By Powershell, OutOfOffice = EndTime + 1 day
      appointment.EndTime = appointment.EndTime.AddDays(1)
    End If
    If (recurrence IsNot Nothing) Then
      appointment.Recurrence = recurrence
    End If

    Log.Debug("DateToLocalFolder2010: 5")
    appointment.MeetingStatus = MeetingStatus.Provisional

    Log.Debug("DateToLocalFolder2010: 6")
    appointment.BusyStatus = BusyStatus.OutOfOffice

    Log.Debug("DateToLocalFolder2010: 7")
    Try
      If cWS Is Nothing Then
        cWS = New clsWebService(gSettings.GlobalSettings, False)
      End If

      ' A failed session ends the call before anything is created; an exception while creating the
      ' service is only logged.
      If cWS.InitSession2010(RessourceMailbox) = False Then
        Exit Sub
      End If

    Catch ex As Exception
      Log.Error("DateToLocalFolder2010 tz1: " & ex.ToString)
    End Try

    Dim extendedPropertyDefinitionVis As PropertyName
    extendedPropertyDefinitionVis = New PropertyName("id", StandardPropertySet.PublicStrings, MapiPropertyType.String)

    Dim extendedPropertyVis As New ExtendedProperty(extendedPropertyDefinitionVis, databaseID)

    Log.Debug("DateToLocalFolder2010: 10")
    appointment.ExtendedProperties.Add(extendedPropertyVis)

    Log.Debug("DateToLocalFolder2010: 11")
    ' Need for find subject to retrieve category from sub()
    Dim cSub As String = sUbject
    Try
      ' The subject's part after its last '[' with ']' removed is compared with each default
      ' subject of the startup language, so 'Absent [Vacation]' gives 'Vacation' and a subject
      ' without '[' is compared whole. The first matching entry with a non-empty category adds it.
      For i As Integer = 0 To gSettings.GlobalSettings.DEFSubject_All_Languages.Count - 1
        If (gSettings.GlobalSettings.DEFSubject_All_Languages(i).Recognition.ToLower() _
                    = mySettingsOof.INI_StartUpLanguage.ToLower()) Then
          Dim CatStringSplitted_SUB As String() = sUbject.Split("["c)
          Dim CatSubjectShort As String = CatStringSplitted_SUB(CatStringSplitted_SUB.Length - 1).Replace("]", "")
          If gSettings.GlobalSettings.DEFSubject_All_Languages(i).Subject = CatSubjectShort Then
            If Not String.IsNullOrEmpty(gSettings.GlobalSettings.DEFSubject_All_Languages(i).Category) Then
              appointment.Categories.Add(gSettings.GlobalSettings.DEFSubject_All_Languages(i).Category)
              Log.Debug("DateToLocalFolder2010: Category added: " & gSettings.GlobalSettings.DEFSubject_All_Languages(i).Category)
              Exit For
            End If
          End If
        End If
      Next
    Catch ex As Exception
      Log.Debug("DateToLocalFolder2010: Category EX: " & ex.Message)
    End Try

    Dim itemdata As ItemId = Nothing
    Try
      ' Errors are only logged; the caller gets no sign whether the item was created.
      itemdata = cWS.ewsService.CreateItem(appointment, folderId)
      Log.Debug("Itemid: " & itemdata.Id)
    Catch ex1 As Exception
      Log.Debug("DateToLocalFolder2010 ex1: " & ex1.ToString)
    End Try
    Log.Debug("DateToLocalFolder2010: 12")
  End Sub

  ''' <summary>
  ''' MasterKey, when set, replaces ExchangeID as the searched value. Top-level public folders are
  ''' searched first and then, like the create path, the whole tree. Delete errors are logged per
  ''' item.
  ''' </summary>
  Public Sub DateKillInPublicFolder2010(info As UserPropertiesInfo)
    If gSettings.GlobalSettings.PublicFolderIsRessourceMailbox Then
      Dim ressourceMailbox As String = gSettings.GlobalSettings.PublicFolder
      Log.Debug("DateKillInPublicFolder2010 RMailBox: " & ressourceMailbox)
      DateKillInLocalFolder2010(ressourceMailbox, info)
      Log.Debug("DateKillInPublicFolder2010 EXIT RMailBox")
      Exit Sub
    End If

    Dim extendedPropertyDefinitionVis As Independentsoft.Exchange.PropertyName
    extendedPropertyDefinitionVis = New PropertyName("id", StandardPropertySet.PublicStrings, MapiPropertyType.String)

    ' Filters on the same 'id' property that the create methods write.
    Dim isExtendedPValGreaterThanContos As New IsEqualTo(extendedPropertyDefinitionVis, info.ExchangeID)
    If (Not String.IsNullOrEmpty(info.MasterKey)) Then
      isExtendedPValGreaterThanContos = New IsEqualTo(extendedPropertyDefinitionVis, info.MasterKey)
    End If

    ' Uses the existing cWS service-mailbox session; this method neither creates cWS nor opens
    ' that session.
    Dim findFolderResponse As FindFolderResponse = cWS.myServiceService.FindFolder(StandardFolder.PublicFoldersRoot)

    Dim publicFolder As Folder = Nothing
    Dim folderFound As Boolean = False
    For i As Integer = 0 To findFolderResponse.Folders.Count - 1
      publicFolder = findFolderResponse.Folders(i)
      If (publicFolder.DisplayName.ToLower() = gSettings.GlobalSettings.PublicFolder.ToLower()) Then
        folderFound = True
        Exit For
      End If
    Next

    If folderFound = False Then
      Dim folderPub = cWS.myServiceService.GetFolder(StandardFolder.PublicFoldersRoot)
      If folderTable.Count = 0 Then
        SearchPublicFolder(folderPub.FolderId)
      End If
      For Each key As String In folderTable.Keys
        Dim folder As Folder = CType(folderTable(key), Folder)
        If (folder.DisplayName.ToLower() = gSettings.GlobalSettings.PublicFolder.ToLower()) Then
          publicFolder = folder
          folderFound = True
          Exit For
        End If
      Next
    End If

    If folderFound = False Then
      Log.Error("- DateKillInPublicFolder2010 - Public Folder 2010 not found")
      Exit Sub
    End If
    Dim findItemResponse As FindItemResponse
    findItemResponse = cWS.myServiceService.FindItem(publicFolder.FolderId,
                    AppointmentPropertyPath.AllPropertyPaths, isExtendedPValGreaterThanContos)

    For i As Integer = 0 To findItemResponse.Items.Count - 1
      If TypeOf findItemResponse.Items(i) Is Appointment Then
        Try
          ' Only appointments are deleted, and no cancellations are sent; a failed delete is
          ' logged and the loop goes on.
          cWS.myServiceService.DeleteItem(findItemResponse.Items(i).ItemId, SendMeetingInvitations.SendToNone)
        Catch ex As Exception
          Log.Error("- DateKillInPublicFolder2010 - ex:" & ex.ToString)
        End Try
      End If
    Next
  End Sub

  ''' <summary>
  ''' Hard-deletes each found appointment whose 'id' property equals MasterKey or, when that is
  ''' empty, ExchangeID. With an empty RessourceMailbox it works on the selected user's calendar;
  ''' otherwise on the calendar of the PublicFolder mailbox, through a fresh session opened as
  ''' RessourceMailbox when PublicFolderIsRessourceMailbox is set, or else through the existing
  ''' service-mailbox session. Errors are not caught here.
  ''' </summary>
  Public Sub DateKillInLocalFolder2010(RessourceMailbox As String, info As UserPropertiesInfo)

    Dim extendedPropertyDefinitionVis As Independentsoft.Exchange.PropertyName
    extendedPropertyDefinitionVis = New PropertyName("id", StandardPropertySet.PublicStrings, MapiPropertyType.String)

    Dim isExtendedPValGreaterThanContos As New IsEqualTo(extendedPropertyDefinitionVis, info.ExchangeID)
    If (Not String.IsNullOrEmpty(info.MasterKey)) Then
      isExtendedPValGreaterThanContos = New IsEqualTo(extendedPropertyDefinitionVis, info.MasterKey)
    End If

    Dim folderId As StandardFolderId
    If String.IsNullOrEmpty(RessourceMailbox) Then
      RessourceMailbox = gSettings.mySelected_user.Mail
      _ewsRessource = New Mailbox(gSettings.mySelected_user.Mail)
      folderId = New StandardFolderId(StandardFolder.Calendar, _ewsRessource)
      If cWS Is Nothing Then
        cWS = New clsWebService(gSettings.GlobalSettings, False)
      End If
      If cWS.InitSession2010(RessourceMailbox) = True Then

        Dim findItemResponse As FindItemResponse
        findItemResponse = cWS.ewsService.FindItem(folderId, AppointmentPropertyPath.AllPropertyPaths, isExtendedPValGreaterThanContos)

        For i As Integer = 0 To findItemResponse.Items.Count - 1
          If TypeOf findItemResponse.Items(i) Is Appointment Then
            ' HardDelete removes the item without moving it to Deleted Items.
            cWS.ewsService.DeleteItem(findItemResponse.Items(i).ItemId, DeleteType.HardDelete)
          End If
        Next
        Exit Sub
      End If
    Else
      _ewsRessource = New Mailbox(gSettings.GlobalSettings.PublicFolder)
      Log.Debug("--> Service-Ressource UserView: " & _ewsRessource.EmailAddress)

      folderId = New StandardFolderId(StandardFolder.Calendar, _ewsRessource)
      If (gSettings.GlobalSettings.PublicFolderIsRessourceMailbox = True) Then
        ' The existing service is dropped so the new one opens its session as the resource
        ' mailbox; later calls on this instance keep using it.
        cWS = Nothing
        If cWS Is Nothing Then
          cWS = New clsWebService(gSettings.GlobalSettings, False)
        End If
        If cWS.InitSession2010(RessourceMailbox) = True Then
          Dim findItemResponse As FindItemResponse
          findItemResponse = cWS.ewsService.FindItem(folderId, AppointmentPropertyPath.AllPropertyPaths, isExtendedPValGreaterThanContos)

          For i As Integer = 0 To findItemResponse.Items.Count - 1
            If TypeOf findItemResponse.Items(i) Is Appointment Then
              cWS.ewsService.DeleteItem(findItemResponse.Items(i).ItemId, DeleteType.HardDelete)
            End If
          Next
          Exit Sub
        End If
      Else
        Dim findItemResponse As FindItemResponse
        ' This path uses cWS as it stands, so a service-mailbox session has to exist already.
        findItemResponse = cWS.myServiceService.FindItem(folderId, AppointmentPropertyPath.AllPropertyPaths, isExtendedPValGreaterThanContos)

        For i As Integer = 0 To findItemResponse.Items.Count - 1
          If TypeOf findItemResponse.Items(i) Is Appointment Then
            cWS.myServiceService.DeleteItem(findItemResponse.Items(i).ItemId, DeleteType.HardDelete)
          End If
        Next
      End If
    End If
  End Sub

  ''' <summary>
  ''' Returns User's stored mail while no service exists, otherwise the mailbox of the current
  ''' session; an exception is logged and yields Nothing.
  ''' </summary>
  Public Function GetReadUserMailbox() As String
    Try
      Log.Debug("GetReadUserMailbox 2010")
      If cWS Is Nothing Then
        Return _user.Mail
      Else
        Return cWS.ewsMailbox.EmailAddress
      End If
    Catch ex As Exception
      Log.Error("GetReadUserMailbox 2010: " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Plain access to _user; several methods read User.Mail without a check, so it has to be set
  ''' before they run.
  ''' </summary>
  Public Property User() As OofUser
    Get
      Return _user
    End Get
    Set(value As OofUser)
      _user = value
    End Set
  End Property

End Class
