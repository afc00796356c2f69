' Stand-in for the commercial EWS client library and the Exchange server behind it, written from
' this project's callers. The Service methods act directly on the store of mailboxes (Store.vb).
'
' Logon: the credentials' user name (alias, mail, DOMAIN\alias or alias@domain) names a directory
' user; a wrong password, or an unknown user name, is refused with a ServiceRequestException
' "(401) Unauthorized. Access denied." on the first request (errorpage offers its password form on
' "access denied"). Empty credentials (default credentials) and an OAuth
' token are accepted as given; they have no own mailbox, so they need ExchangeImpersonation or an
' explicit mailbox. An authenticated caller may open every mailbox of the directory (as a service
' account with impersonation rights does).
Imports System.Net
Imports System.Globalization

Namespace Independentsoft.Exchange

    Public Class Service

        Private ReadOnly _url As String
        Private ReadOnly _credentials As ICredentials
        Private Shared ReadOnly _owaOptions As New Dictionary(Of String, OwaOptions)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' RequestServerVersion, KeepAlive, Proxy, MailboxCulture and Headers are only stored: no
        ''' method of this stub reads them. In the library they shape the request that is sent to
        ''' the server.
        ''' </summary>
        Public Property RequestServerVersion As RequestServerVersion = RequestServerVersion.Exchange2016
        Public Property KeepAlive As Boolean = True
        Public Property Proxy As IWebProxy
        Public Property OAuthToken As OAuthToken
        Public Property ExchangeImpersonation As Identity
        Public Property MailboxCulture As String
        Public ReadOnly Property Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public ReadOnly Property Url As String
            Get
                Return _url
            End Get
        End Property

        Public Sub New(url As String)
            _url = url
        End Sub

        Public Sub New(url As String, credentials As ICredentials)
            _url = url
            _credentials = credentials
        End Sub

#Region "Session"

        ''' <summary>The directory user of the credentials, Nothing for empty credentials or a token.</summary>
        Private Function Authenticate() As DirectoryUser
            Dim nc As NetworkCredential = Nothing
            If _credentials IsNot Nothing Then
                nc = TryCast(_credentials, NetworkCredential)
                If nc Is Nothing Then
                    Try
                        nc = _credentials.GetCredential(New Uri(If(String.IsNullOrEmpty(_url), "http://localhost/", _url)), "Basic")
                    Catch ex As Exception
                        nc = Nothing
                    End Try
                End If
            End If
            If nc Is Nothing OrElse String.IsNullOrEmpty(nc.UserName) Then Return Nothing

            Dim users As List(Of DirectoryUser) = ExchangeStore.LoadDirectory()
            Dim u As DirectoryUser = ExchangeStore.FindUserByLogon(users, nc.UserName)
            If u Is Nothing OrElse u.Password <> If(nc.Password, "") Then
                Throw New ServiceRequestException("The remote server returned an error: (401) Unauthorized. Access denied.")
            End If
            Return u
        End Function

        Private Function Run(Of T)(work As Func(Of DirectoryUser, T)) As T
            SyncLock ExchangeStore.Gate
                Using ExchangeStore.FileLock()
                    Dim user As DirectoryUser = Authenticate()
                    Return work(user)
                End Using
            End SyncLock
        End Function

        ''' <summary>The mailbox a bare standard folder means: the impersonated one, else the own one.</summary>
        Private Function CurrentAddress(user As DirectoryUser) As String
            If ExchangeImpersonation IsNot Nothing AndAlso Not String.IsNullOrEmpty(ExchangeImpersonation.PrimarySmtpAddress) Then
                Return ExchangeImpersonation.PrimarySmtpAddress
            End If
            If user IsNot Nothing Then Return user.Mail
            Throw New ServiceRequestException("The mailbox of the request could not be determined: no user and no impersonation.")
        End Function

        Private Function ResolveFolder(user As DirectoryUser, folderId As FolderId, ByRef mb As MailboxRecord) As FolderRecord
            If folderId Is Nothing Then Throw New ServiceRequestException("Folder id is missing.")
            Dim sf As StandardFolderId = TryCast(folderId, StandardFolderId)
            If sf IsNot Nothing Then
                If sf.Folder = StandardFolder.PublicFolders OrElse sf.Folder = StandardFolder.PublicFoldersRoot Then
                    mb = ExchangeStore.LoadMailbox(ExchangeStore.PublicFoldersKey)
                    Return mb.FindWellKnown("publicfoldersroot")
                End If
                Dim address As String
                If sf.Mailbox IsNot Nothing AndAlso Not String.IsNullOrEmpty(sf.Mailbox.EmailAddress) Then
                    address = sf.Mailbox.EmailAddress
                Else
                    address = CurrentAddress(user)
                End If
                mb = ExchangeStore.LoadMailbox(address)
                Dim wk As String
                Select Case sf.Folder
                    Case StandardFolder.Root, StandardFolder.MailboxRoot : wk = "root"
                    Case StandardFolder.MessageFolderRoot : wk = "msgfolderroot"
                    Case Else : wk = sf.Folder.ToString().ToLowerInvariant()
                End Select
                Return mb.FindWellKnown(wk)
            End If
            Dim owner As String = ExchangeStore.AddressFromId(folderId.Id)
            If owner Is Nothing Then Throw New ServiceRequestException("Id is malformed.")
            mb = ExchangeStore.LoadMailbox(owner)
            Dim f As FolderRecord = mb.FindFolder(folderId.Id)
            If f Is Nothing Then Throw New ServiceRequestException("The specified folder could not be found in the store.")
            Return f
        End Function

        ''' <summary>Splits an item id into the stored id and an occurrence index (0 = none).</summary>
        Private Shared Function SplitItemId(id As String, ByRef index As Integer) As String
            index = 0
            If String.IsNullOrEmpty(id) Then Return id
            Dim parts As String() = id.Split("."c)
            If parts.Length = 3 AndAlso parts(2).StartsWith("o") Then
                Integer.TryParse(parts(2).Substring(1), NumberStyles.Integer, CultureInfo.InvariantCulture, index)
                Return parts(0) & "." & parts(1)
            End If
            Return id
        End Function

        Private Function LoadItem(itemId As ItemId, ByRef mb As MailboxRecord, ByRef index As Integer) As ItemRecord
            If itemId Is Nothing OrElse String.IsNullOrEmpty(itemId.Id) Then Throw New ServiceRequestException("Id is malformed.")
            Dim baseId As String = SplitItemId(itemId.Id, index)
            Dim owner As String = ExchangeStore.AddressFromId(baseId)
            If owner Is Nothing Then Throw New ServiceRequestException("Id is malformed.")
            mb = ExchangeStore.LoadMailbox(owner)
            Dim rec As ItemRecord = mb.FindItem(baseId)
            If rec Is Nothing Then Throw New ServiceRequestException("The specified object was not found in the store.")
            If TypeOf itemId Is OccurrenceItemId Then index = CType(itemId, OccurrenceItemId).Index
            If TypeOf itemId Is RecurringMasterItemId Then
                If Not rec.HasRecurrence Then Throw New ServiceRequestException("The item is not a recurring item.")
                index = 0
            End If
            Return rec
        End Function

        Private Shared Sub Touch(rec As ItemRecord)
            rec.ChangeKey = ExchangeStore.NewChangeKey()
            rec.SetProp("LastModifiedTime", ExchangeStore.DateToText(DateTime.UtcNow))
        End Sub

#End Region

#Region "Items"

        Public Function CreateItem(item As Item, parentFolderId As FolderId) As ItemId
            Return Run(Function(user)
                           Dim mb As MailboxRecord = Nothing
                           Dim f As FolderRecord = ResolveFolder(user, parentFolderId, mb)
                           Dim rec As New ItemRecord With {
                               .Id = ExchangeStore.NewId(mb.Address),
                               .FolderId = f.Id,
                               .Type = item.TypeName
                           }
                           item.WriteTo(rec)
                           rec.SetProp("CreationTime", ExchangeStore.DateToText(DateTime.UtcNow))
                           Touch(rec)
                           mb.Items.Add(rec)
                           ExchangeStore.SaveMailbox(mb)
                           Return New ItemId(rec.Id, rec.ChangeKey)
                       End Function)
        End Function

        Public Function GetItem(itemId As ItemId) As Item
            Return GetItem(itemId, Nothing)
        End Function

        ''' <summary>
        ''' Every property of the item comes back whatever propertyPaths holds. The argument is
        ''' ignored here, while EWS returns only the base shape plus the requested properties.
        ''' </summary>
        Public Function GetItem(itemId As ItemId, propertyPaths As IList(Of PropertyPath)) As Item
            Return Run(Function(user)
                           Dim mb As MailboxRecord = Nothing
                           Dim index As Integer
                           Dim rec As ItemRecord = LoadItem(itemId, mb, index)
                           If index > 0 Then Return CType(Appointment.Occurrence(rec, index), Item)
                           Return Item.FromRecord(rec)
                       End Function)
        End Function

        Public Function GetAppointment(itemId As String) As Appointment
            Dim result As Item = GetItem(New ItemId(itemId, Nothing))
            If TypeOf result Is Appointment Then Return CType(result, Appointment)
            Throw New ServiceRequestException("The item is not an appointment.")
        End Function

        Public Function GetContact(itemId As ItemId) As Contact
            Dim result As Item = GetItem(itemId)
            If TypeOf result Is Contact Then Return CType(result, Contact)
            Throw New ServiceRequestException("The item is not a contact.")
        End Function

        Public Function GetMessage(itemId As ItemId) As Message
            Dim result As Item = GetItem(itemId)
            If TypeOf result Is Message Then Return CType(result, Message)
            Throw New ServiceRequestException("The item is not a message.")
        End Function

        Public Function GetMessageFile(itemId As ItemId) As MessageFile
            Return New MessageFile(GetMessage(itemId).MimeContent.Text)
        End Function

        Public Function UpdateItem(itemId As ItemId, [property] As [Property]) As UpdateItemResponse
            Return UpdateItem(itemId, New List(Of [Property]) From {[property]})
        End Function

        ''' <summary>
        ''' For an occurrence id, the properties are written to the series record, so every
        ''' occurrence changes. EWS changes only that occurrence and turns it into an exception of
        ''' the series.
        ''' </summary>
        Public Function UpdateItem(itemId As ItemId, properties As List(Of [Property])) As UpdateItemResponse
            Return Run(Function(user)
                           Dim mb As MailboxRecord = Nothing
                           Dim index As Integer
                           Dim rec As ItemRecord = LoadItem(itemId, mb, index)
                           For Each p In properties
                               If p IsNot Nothing AndAlso p.PropertyPath IsNot Nothing Then Item.SetValue(rec, p)
                           Next
                           Touch(rec)
                           ExchangeStore.SaveMailbox(mb)
                           Dim id As String = rec.Id
                           If index > 0 Then id = id & ".o" & index.ToString(CultureInfo.InvariantCulture)
                           Return New UpdateItemResponse(id, rec.ChangeKey)
                       End Function)
        End Function

        Public Function DeleteItem(itemId As ItemId) As Response
            Return DeleteItem(itemId, DeleteType.HardDelete)
        End Function

        ''' <summary>
        ''' sendMeetingCancellations is ignored here, so no cancellation is ever sent. EWS sends
        ''' cancellations to attendees when asked.
        ''' </summary>
        Public Function DeleteItem(itemId As ItemId, sendMeetingCancellations As SendMeetingInvitations) As Response
            Return DeleteItem(itemId, DeleteType.HardDelete)
        End Function

        ''' <summary>Deletes the item (an occurrence id deletes its whole series).</summary>
        Public Function DeleteItem(itemId As ItemId, deleteType As DeleteType) As Response
            ' deleteType is not used. Every delete removes the record outright, while EWS moves
            ' the item to Deleted Items for MoveToDeletedItems and keeps it recoverable for
            ' SoftDelete. Deleting an occurrence id removes the whole series, where EWS deletes
            ' only that one occurrence.
            Return Run(Function(user)
                           Dim mb As MailboxRecord = Nothing
                           Dim index As Integer
                           Dim rec As ItemRecord = LoadItem(itemId, mb, index)
                           mb.Items.Remove(rec)
                           ExchangeStore.SaveMailbox(mb)
                           Return New Response
                       End Function)
        End Function

        ''' <summary>Moves the item; it gets a new id in the destination folder.</summary>
        Public Function MoveItem(itemId As ItemId, destinationFolderId As FolderId) As ItemInfoResponse
            Return Run(Function(user)
                           Dim source As MailboxRecord = Nothing
                           Dim index As Integer
                           Dim rec As ItemRecord = LoadItem(itemId, source, index)
                           Dim dest As MailboxRecord = Nothing
                           Dim f As FolderRecord = ResolveFolder(user, destinationFolderId, dest)
                           If String.Equals(dest.Address, source.Address, StringComparison.OrdinalIgnoreCase) Then
                               dest = source
                           Else
                               source.Items.Remove(rec)
                               ExchangeStore.SaveMailbox(source)
                               dest.Items.Add(rec)
                           End If
                           rec.Id = ExchangeStore.NewId(dest.Address)
                           rec.FolderId = f.Id
                           Touch(rec)
                           ExchangeStore.SaveMailbox(dest)
                           Dim response As New ItemInfoResponse
                           response.Items.Add(Item.FromRecord(rec))
                           Return response
                       End Function)
        End Function

#End Region

#Region "FindItem"

        Public Function FindItem(folderId As FolderId) As FindItemResponse
            Return FindItemCore(folderId, Nothing, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' In every FindItem overload, propertyPaths is dropped and each found item carries all its
        ''' stored properties. EWS returns the requested shape instead.
        ''' </summary>
        Public Function FindItem(folderId As FolderId, propertyPaths As IList(Of PropertyPath)) As FindItemResponse
            Return FindItemCore(folderId, Nothing, Nothing, Nothing)
        End Function

        Public Function FindItem(folderId As FolderId, propertyPaths As IList(Of PropertyPath), restriction As Restriction) As FindItemResponse
            Return FindItemCore(folderId, restriction, Nothing, Nothing)
        End Function

        Public Function FindItem(folderId As FolderId, propertyPaths As IList(Of PropertyPath), view As IndexedPageView) As FindItemResponse
            Return FindItemCore(folderId, Nothing, view, Nothing)
        End Function

        Public Function FindItem(folderId As FolderId, propertyPaths As IList(Of PropertyPath), restriction As Restriction, view As IndexedPageView) As FindItemResponse
            Return FindItemCore(folderId, restriction, view, Nothing)
        End Function

        Public Function FindItem(folderId As FolderId, restriction As Restriction, view As IndexedPageView) As FindItemResponse
            Return FindItemCore(folderId, restriction, view, Nothing)
        End Function

        Public Function FindItem(folderId As FolderId, propertyPaths As IList(Of PropertyPath), view As CalendarView) As FindItemResponse
            Return FindItemCore(folderId, Nothing, Nothing, view)
        End Function

        Private Function FindItemCore(folderId As FolderId, restriction As Restriction, page As IndexedPageView, calendar As CalendarView) As FindItemResponse
            Return Run(Function(user)
                           Dim mb As MailboxRecord = Nothing
                           Dim f As FolderRecord = ResolveFolder(user, folderId, mb)
                           Dim found As New List(Of Item)
                           For Each rec In mb.Items
                               If rec.FolderId <> f.Id Then Continue For
                               Dim current As ItemRecord = rec
                               If restriction IsNot Nothing AndAlso Not restriction.Matches(Function(p) Item.ValueOf(current, p)) Then Continue For
                               If calendar Is Nothing Then
                                   found.Add(Item.FromRecord(rec))
                               ElseIf rec.Type = "Appointment" Then
                                   Dim apps As List(Of Appointment) = If(rec.HasRecurrence, Appointment.Occurrences(rec), New List(Of Appointment) From {CType(Item.FromRecord(rec), Appointment)})
                                   found.AddRange(apps.Where(Function(app) app.StartTime < calendar.EndDate AndAlso app.EndTime > calendar.StartDate))
                               End If
                           Next
                           If calendar IsNot Nothing Then
                               found = found.OrderBy(Function(i) CType(i, Appointment).StartTime).ToList()
                           End If

                           Dim response As New FindItemResponse With {.TotalItemsInView = found.Count}
                           If page Is Nothing Then
                               response.Items = found
                               response.IndexedPagingOffset = found.Count
                           Else
                               Dim offset As Integer = Math.Max(0, page.Offset)
                               Dim take As Integer = If(page.MaxEntries > 0, page.MaxEntries, found.Count)
                               Dim start As Integer = offset
                               If page.BasePoint = IndexBasePoint.End Then start = Math.Max(0, found.Count - offset - take)
                               Dim part As List(Of Item) = found.Skip(start).Take(take).ToList()
                               response.Items = part
                               response.IndexedPagingOffset = offset + part.Count
                           End If
                           Return response
                       End Function)
        End Function

#End Region

#Region "Folders"

        Public Function GetFolder(folderId As FolderId) As Folder
            Return Run(Function(user)
                           Dim mb As MailboxRecord = Nothing
                           Dim f As FolderRecord = ResolveFolder(user, folderId, mb)
                           Return Folder.FromRecord(mb, f)
                       End Function)
        End Function

        Public Function GetFolder(folderId As String) As Folder
            Return GetFolder(New FolderId(folderId))
        End Function

        Public Function FindFolder(parentFolderId As FolderId) As FindFolderResponse
            Return FindFolderCore(parentFolderId, Nothing)
        End Function

        Public Function FindFolder(parentFolderId As FolderId, restriction As Restriction) As FindFolderResponse
            Return FindFolderCore(parentFolderId, restriction)
        End Function

        ''' <summary>
        ''' As with FindItem, propertyPaths is ignored and every folder comes back in full.
        ''' </summary>
        Public Function FindFolder(parentFolderId As FolderId, propertyPaths As IList(Of PropertyPath)) As FindFolderResponse
            Return FindFolderCore(parentFolderId, Nothing)
        End Function

        Public Function FindFolder(parentFolderId As FolderId, propertyPaths As IList(Of PropertyPath), restriction As Restriction) As FindFolderResponse
            Return FindFolderCore(parentFolderId, restriction)
        End Function

        ''' <summary>The direct subfolders (shallow traversal) that match the restriction.</summary>
        Private Function FindFolderCore(parentFolderId As FolderId, restriction As Restriction) As FindFolderResponse
            Return Run(Function(user)
                           Dim mb As MailboxRecord = Nothing
                           Dim parent As FolderRecord = ResolveFolder(user, parentFolderId, mb)
                           Dim response As New FindFolderResponse
                           For Each f In mb.Folders
                               If f.ParentId <> parent.Id Then Continue For
                               Dim current As FolderRecord = f
                               If restriction IsNot Nothing AndAlso Not restriction.Matches(Function(p) Folder.ValueOf(current, p)) Then Continue For
                               response.Folders.Add(Folder.FromRecord(mb, f))
                           Next
                           Return response
                       End Function)
        End Function

        Public Function CreateFolder(folder As Folder, parentFolderId As FolderId) As FolderId
            Return Run(Function(user)
                           Dim mb As MailboxRecord = Nothing
                           Dim parent As FolderRecord = ResolveFolder(user, parentFolderId, mb)
                           For Each f In mb.Folders
                               If f.ParentId = parent.Id AndAlso String.Equals(f.DisplayName, folder.DisplayName, StringComparison.OrdinalIgnoreCase) Then
                                   Throw New ServiceRequestException("A folder with the specified name already exists.")
                               End If
                           Next
                           Dim cls As String = If(folder.CreateClass, folder.FolderClass)
                           If String.IsNullOrEmpty(cls) Then cls = "IPF.Note"
                           Dim created As FolderRecord = ExchangeStore.AddFolder(mb, parent.Id, "", folder.DisplayName, cls)
                           created.IsHidden = folder.IsHidden
                           ExchangeStore.SaveMailbox(mb)
                           Return New FolderId(created.Id)
                       End Function)
        End Function

        ''' <summary>Deletes the folder with its subfolders and their items.</summary>
        Public Function DeleteFolder(folderId As FolderId) As Response
            Return Run(Function(user)
                           Dim mb As MailboxRecord = Nothing
                           Dim f As FolderRecord = ResolveFolder(user, folderId, mb)
                           If Not String.IsNullOrEmpty(f.WellKnown) Then Throw New ServiceRequestException("Distinguished folders cannot be deleted.")
                           Dim doomed As New HashSet(Of String) From {f.Id}
                           Dim grown As Boolean = True
                           While grown
                               grown = False
                               For Each x In mb.Folders
                                   If x.ParentId IsNot Nothing AndAlso doomed.Contains(x.ParentId) AndAlso doomed.Add(x.Id) Then grown = True
                               Next
                           End While
                           mb.Folders.RemoveAll(Function(x) doomed.Contains(x.Id))
                           mb.Items.RemoveAll(Function(i) doomed.Contains(i.FolderId))
                           ExchangeStore.SaveMailbox(mb)
                           Return New Response
                       End Function)
        End Function

        ''' <summary>
        ''' Only IsHidden, DisplayName and FolderClass are applied. Any other property path is
        ''' skipped without an error, whereas the server would set it.
        ''' </summary>
        Public Function UpdateFolder(folderId As FolderId, properties As List(Of [Property])) As Response
            Return Run(Function(user)
                           Dim mb As MailboxRecord = Nothing
                           Dim f As FolderRecord = ResolveFolder(user, folderId, mb)
                           For Each p In properties
                               If p Is Nothing OrElse p.PropertyPath Is Nothing Then Continue For
                               Select Case p.PropertyPath.Name
                                   Case "IsHidden" : f.IsHidden = String.Equals(p.Value, "true", StringComparison.OrdinalIgnoreCase)
                                   Case "DisplayName" : f.DisplayName = p.Value
                                   Case "FolderClass" : f.FolderClass = p.Value
                               End Select
                           Next
                           ExchangeStore.SaveMailbox(mb)
                           Return New Response
                       End Function)
        End Function

#End Region

#Region "Out of office"

        Public Function GetOutOfOffice(mailbox As String) As OutOfOfficeResponse
            Return Run(Function(user)
                           Dim mb As MailboxRecord = ExchangeStore.LoadMailbox(mailbox)
                           Dim oof As New OutOfOffice With {
                               .State = Appointment.ParseEnum(Of OutOfOfficeState)(mb.OofState),
                               .ExternalAudience = Appointment.ParseEnum(Of ExternalAudience)(mb.OofAudience),
                               .InternalReply = New ReplyBody(mb.OofInternal),
                               .ExternalReply = New ReplyBody(mb.OofExternal)
                           }
                           If mb.OofStart IsNot Nothing AndAlso mb.OofEnd IsNot Nothing Then
                               oof.Duration = New TimeDuration(ExchangeStore.TextToUtcDate(mb.OofStart), ExchangeStore.TextToUtcDate(mb.OofEnd))
                           End If
                           Return New OutOfOfficeResponse With {.OutOfOffice = oof}
                       End Function)
        End Function

        ''' <summary>Stores the settings; Duration times are taken as UTC.</summary>
        Public Function SetOutOfOffice(outOfOffice As OutOfOffice, mailbox As String) As Response
            Return Run(Function(user)
                           Dim mb As MailboxRecord = ExchangeStore.LoadMailbox(mailbox)
                           mb.OofState = outOfOffice.State.ToString()
                           mb.OofAudience = outOfOffice.ExternalAudience.ToString()
                           If outOfOffice.Duration IsNot Nothing Then
                               mb.OofStart = ExchangeStore.DateToText(AsUtc(outOfOffice.Duration.StartTime))
                               mb.OofEnd = ExchangeStore.DateToText(AsUtc(outOfOffice.Duration.EndTime))
                           End If
                           mb.OofInternal = If(outOfOffice.InternalReply Is Nothing, "", If(outOfOffice.InternalReply.Message, ""))
                           mb.OofExternal = If(outOfOffice.ExternalReply Is Nothing, "", If(outOfOffice.ExternalReply.Message, ""))
                           ExchangeStore.SaveMailbox(mb)
                           Return New Response
                       End Function)
        End Function

        Private Shared Function AsUtc(d As DateTime) As DateTime
            If d.Kind = DateTimeKind.Local Then Return d.ToUniversalTime()
            Return DateTime.SpecifyKind(d, DateTimeKind.Utc)
        End Function

#End Region

#Region "Rules"

        Public Function GetRules() As GetRulesResponse
            Return GetRulesCore(Nothing)
        End Function

        Public Function GetRules(mailbox As String) As GetRulesResponse
            Return GetRulesCore(mailbox)
        End Function

        Private Function GetRulesCore(mailbox As String) As GetRulesResponse
            Return Run(Function(user)
                           Dim mb As MailboxRecord = ExchangeStore.LoadMailbox(If(String.IsNullOrEmpty(mailbox), CurrentAddress(user), mailbox))
                           Dim response As New GetRulesResponse
                           For Each e In mb.Rules.OrderBy(Function(x) CInt(x.Attribute("priority").Value))
                               response.Rules.Add(Rule.FromElement(e))
                           Next
                           Return response
                       End Function)
        End Function

        ''' <summary>
        ''' removeOutlookRuleBlob has no effect here, because this store never keeps a client-side
        ''' rule blob. The same holds for UpdateRule.
        ''' </summary>
        Public Function CreateRule(rule As Rule, removeOutlookRuleBlob As Boolean) As Response
            Return Run(Function(user)
                           Dim mb As MailboxRecord = ExchangeStore.LoadMailbox(CurrentAddress(user))
                           rule.Id = ExchangeStore.NewId(mb.Address)
                           If rule.Priority < 1 Then rule.Priority = 1
                           ResolveRuleFolder(user, rule)
                           mb.Rules.Add(rule.ToElement())
                           ExchangeStore.SaveMailbox(mb)
                           rule.IsExist = True
                           Return New Response
                       End Function)
        End Function

        Public Function UpdateRule(rule As Rule, removeOutlookRuleBlob As Boolean) As Response
            Return Run(Function(user)
                           Dim mb As MailboxRecord = ExchangeStore.LoadMailbox(CurrentAddress(user))
                           Dim index As Integer = mb.Rules.FindIndex(Function(e) e.Attribute("id").Value = rule.Id)
                           If index < 0 Then Throw New ServiceRequestException("The rule could not be found: " & rule.Id)
                           ResolveRuleFolder(user, rule)
                           mb.Rules(index) = rule.ToElement()
                           ExchangeStore.SaveMailbox(mb)
                           Return New Response
                       End Function)
        End Function

        Public Function DeleteRule(ruleId As String) As Response
            Return Run(Function(user)
                           Dim mb As MailboxRecord = ExchangeStore.LoadMailbox(CurrentAddress(user))
                           If mb.Rules.RemoveAll(Function(e) e.Attribute("id").Value = ruleId) = 0 Then
                               Throw New ServiceRequestException("The rule could not be found: " & ruleId)
                           End If
                           ExchangeStore.SaveMailbox(mb)
                           Return New Response
                       End Function)
        End Function

        Private Sub ResolveRuleFolder(user As DirectoryUser, rule As Rule)
            If rule.Actions Is Nothing OrElse rule.Actions.MoveToFolder Is Nothing Then Return
            If TypeOf rule.Actions.MoveToFolder Is StandardFolderId Then
                Dim mb As MailboxRecord = Nothing
                rule.Actions.MoveToFolder = New FolderId(ResolveFolder(user, rule.Actions.MoveToFolder, mb).Id)
            End If
        End Sub

#End Region

#Region "Directory"

        Public Function ResolveNames(unresolvedEntry As String) As ResolveNamesResponse
            Return ResolveNamesCore(unresolvedEntry)
        End Function

        ''' <summary>
        ''' returnFullContactData and searchScope are ignored in all overloads. The search always
        ''' runs over the directory, and every resolution carries contact data, which the server
        ''' includes only when full contact data is requested.
        ''' </summary>
        Public Function ResolveNames(unresolvedEntry As String, returnFullContactData As Boolean) As ResolveNamesResponse
            Return ResolveNamesCore(unresolvedEntry)
        End Function

        Public Function ResolveNames(unresolvedEntry As String, searchScope As ResolveNamesSearchScope) As ResolveNamesResponse
            Return ResolveNamesCore(unresolvedEntry)
        End Function

        Public Function ResolveNames(unresolvedEntry As String, returnFullContactData As Boolean, searchScope As ResolveNamesSearchScope) As ResolveNamesResponse
            Return ResolveNamesCore(unresolvedEntry)
        End Function

        ''' <summary>
        ''' Directory users whose display name, alias, mail or name parts contain the text (an exact
        ''' match of display name, alias or mail alone when there is one).
        ''' </summary>
        Private Function ResolveNamesCore(text As String) As ResolveNamesResponse
            Return Run(Function(user)
                           Dim response As New ResolveNamesResponse
                           Dim search As String = If(text, "").Trim()
                           If search.StartsWith("smtp:", StringComparison.OrdinalIgnoreCase) Then search = search.Substring(5)
                           If search = "" Then Return response
                           Dim users As List(Of DirectoryUser) = ExchangeStore.LoadDirectory()
                           ' An exact display name, alias or address resolves to that entry alone.
                           Dim hits As List(Of DirectoryUser) = users.Where(Function(x) String.Equals(x.Mail, search, StringComparison.OrdinalIgnoreCase) OrElse
                                                                                       String.Equals(x.Alias_, search, StringComparison.OrdinalIgnoreCase) OrElse
                                                                                       String.Equals(x.DisplayName, search, StringComparison.OrdinalIgnoreCase)).ToList()
                           If hits.Count = 0 Then
                               hits = users.Where(Function(x) {x.DisplayName, x.Alias_, x.Mail, x.GivenName, x.Surname}.Any(
                                   Function(field) Not String.IsNullOrEmpty(field) AndAlso field.IndexOf(search, StringComparison.OrdinalIgnoreCase) >= 0)).ToList()
                           End If
                           For Each u In hits
                               response.Resolutions.Add(New Resolution With {
                                   .Mailbox = New Mailbox(u.Mail) With {.Name = u.DisplayName},
                                   .Contact = New Contact With {
                                       .DisplayName = u.DisplayName,
                                       .GivenName = u.GivenName,
                                       .Surname = u.Surname,
                                       .CompanyName = u.Company,
                                       .Department = u.Department,
                                       .BusinessPhone = u.Phone,
                                       .OfficeLocation = u.Office,
                                       .JobTitle = u.Title,
                                       .AssistantName = u.Alias_,
                                       .Email1Address = u.Mail,
                                       .Email1DisplayName = u.DisplayName
                                   }
                               })
                           Next
                           Return response
                       End Function)
        End Function

        ''' <summary>The delegates of the mailbox (the directory's delegates of that user).</summary>
        Public Function GetDelegate(mailbox As Mailbox, includePermissions As Boolean) As DelegateResponse
            Return Run(Function(user)
                           Dim users As List(Of DirectoryUser) = ExchangeStore.LoadDirectory()
                           Dim owner As DirectoryUser = ExchangeStore.FindUserByMail(users, If(mailbox Is Nothing, CurrentAddress(user), mailbox.EmailAddress))
                           If owner Is Nothing Then Throw New ServiceRequestException("The SMTP address has no mailbox associated with it.")
                           Dim response As New DelegateResponse
                           For Each d In owner.Delegates
                               Dim du As DirectoryUser = ExchangeStore.FindUserByMail(users, d)
                               response.DelegateUserResponses.Add(New DelegateUserResponse With {
                                   .DelegateUser = New DelegateUser With {
                                       .UserId = New UserId With {
                                           .PrimarySmtpAddress = If(du Is Nothing, d, du.Mail),
                                           .DisplayName = If(du Is Nothing, d, du.DisplayName)}}})
                           Next
                           Return response
                       End Function)
        End Function

#End Region

#Region "Time zones, availability, options"

        ''' <summary>The Windows zone ids the program uses plus the zones this host knows.</summary>
        Public Function GetServerTimeZones() As GetServerTimeZonesResponse
            Return Run(Function(user)
                           Dim response As New GetServerTimeZonesResponse
                           Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
                           response.TimeZoneDefinitions.Add(New TimeZoneDefinition("W. Europe Standard Time", "(UTC+01:00) Amsterdam, Berlin, Bern, Rome, Stockholm, Vienna"))
                           seen.Add("W. Europe Standard Time")
                           Try
                               For Each tz In TimeZoneInfo.GetSystemTimeZones()
                                   If seen.Add(tz.Id) Then response.TimeZoneDefinitions.Add(New TimeZoneDefinition(tz.Id, tz.DisplayName))
                               Next
                           Catch ex As Exception
                           End Try
                           Return response
                       End Function)
        End Function

        ''' <summary>Free/busy of the mailbox's calendar items in the window.</summary>
        Public Function GetAvailability(mailbox As MailboxData, timeZone As SerializableTimeZone, options As FreeBusyViewOptions) As AvailabilityResponse
            ' timeZone and everything in options except StartTime and EndTime are unused. Each
            ' calendar item or occurrence in the window becomes one detailed event with its stored
            ' times.
            Dim found As FindItemResponse = FindItem(New StandardFolderId(StandardFolder.Calendar, mailbox.Email), Nothing, New CalendarView(options.StartTime, options.EndTime))
            Dim fb As New FreeBusyResponse
            For Each i In found.Items
                Dim app As Appointment = CType(i, Appointment)
                Dim status As LegacyFreeBusy = LegacyFreeBusy.Busy
                Select Case app.BusyStatus
                    Case BusyStatus.Free : status = LegacyFreeBusy.Free
                    Case BusyStatus.Tentative : status = LegacyFreeBusy.Tentative
                    Case BusyStatus.OutOfOffice : status = LegacyFreeBusy.OutOfOffice
                End Select
                fb.FreeBusyView.CalendarEvents.Add(New CalendarEvent With {
                    .Id = app.ItemId.Id, .Subject = app.Subject, .Location = app.Location,
                    .StartTime = app.StartTime, .EndTime = app.EndTime, .LegacyFreeBusyStatus = status})
            Next
            Dim response As New AvailabilityResponse
            response.FreeBusyResponses.Add(fb)
            Return response
        End Function

        Public Function GetOwaOptions(folderId As StandardFolderId) As OwaOptions
            Return Run(Function(user)
                           Dim mb As MailboxRecord = Nothing
                           ResolveFolder(user, folderId, mb)
                           Dim options As OwaOptions = Nothing
                           _owaOptions.TryGetValue(mb.Address, options)
                           Return options
                       End Function)
        End Function

        Public Function CreateOwaOptions(options As OwaOptions, folderId As StandardFolderId) As Response
            Return Run(Function(user)
                           Dim mb As MailboxRecord = Nothing
                           ResolveFolder(user, folderId, mb)
                           _owaOptions(mb.Address) = options
                           Return New Response
                       End Function)
        End Function

        Public Function UpdateOwaOptions(options As OwaOptions) As Response
            Return Run(Function(user)
                           _owaOptions(CurrentAddress(user)) = options
                           Return New Response
                       End Function)
        End Function

#End Region

    End Class

End Namespace
