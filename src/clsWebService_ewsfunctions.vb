' Manages a per-mailbox holding folder and a matching server-side rule through the Exchange client
' ewsService. A rule whose display name starts with WlbFolderName moves mail received within a
' date range into that folder. CreateWLBRule removes every such rule first, then makes sure the
' folder exists through GetWLBFolderID and CreateWLBFolder. WLBInboxMoveToWLB and WLBMoveToInbox
' move existing mail in pages of 100, and DeleteWLBFolder empties the folder back to the inbox
' before deleting it. Rule deletion runs on a delegate with a 30-second wait, and a mailbox whose
' deletion times out is recorded.
Imports Independentsoft.Exchange
Imports System.Threading

Partial Public Class clsWebService

#Region "Functions_section_WLB"

    Public Delegate Sub BgwInfoEventHandler(IndexedPagingOffset As Integer, TotalItemsInView As Integer)
    Public Delegate Sub ReadDoneEventHandler()
    Private Delegate Function WorkDelegate(ByVal arg As clsForwardInfo) As ForwardInfo
    Private Delegate Function WorkDelegateDelete(ByVal arg As clsForwardInfo) As Boolean
#End Region

#Region "Work_Life_Balance"
    ''' <summary>
    ''' Reports its outcome as a status string and does not throw for ServiceRequestException or
    ''' WebException; other exceptions propagate. A known ID counts as existing only when GetFolder
    ''' returns a folder; otherwise a new folder is created under the message-folder root.
    ''' </summary>
    Public Function CreateWLBFolder(sMailbox As String) As String
        Try
            Dim wfolderId As FolderId

            wfolderId = GetWLBFolderID(sMailbox)
            Dim sendidbox As New Mailbox(sMailbox)

            Dim rootFolderid As New StandardFolderId(StandardFolder.MessageFolderRoot, sendidbox)

            If wfolderId IsNot Nothing Then
                If ewsService.GetFolder(wfolderId) IsNot Nothing Then
                    Log.Debug("WLB Folder already exist")
                    Return "WLB Folder already exist"
                End If
            End If

            Dim newFolder As New Independentsoft.Exchange.Folder(WlbFolderName)

            ewsService.CreateFolder(newFolder, rootFolderid)

            Return "Folder created"
        Catch serviceRequestException As Independentsoft.Exchange.ServiceRequestException
            Return "SRE-Error: " + serviceRequestException.Message
        Catch ex As System.Net.WebException
            Return "Error: " + ex.Message
        End Try
    End Function

    Public Function DeleteWLBFolder(sMailbox As String) As String
        Try
            Dim wfolderId As FolderId
            wfolderId = GetWLBFolderID(sMailbox)

            Dim sendidbox As New Mailbox(sMailbox)

            Dim rootFolderid As New StandardFolderId(StandardFolder.MailboxRoot, sendidbox)

            If wfolderId IsNot Nothing Then
                ' Runs before DeleteFolder so held mail goes back to the inbox first. Items whose
                ' move fails are skipped there; the folder is then kept with them in it.
                Me.WLBMoveToInbox(sMailbox, False)
                If Me.WLBMoveToInbox(sMailbox, True) > 0 Then
                    Return "Error: folder not empty"
                End If
                ewsService.DeleteFolder(wfolderId)
            End If
        Catch serviceRequestException As Independentsoft.Exchange.ServiceRequestException
            Return "SRE-Error: " + serviceRequestException.Message
        Catch ex As System.Net.WebException
            Return "Error: " + ex.Message
        End Try

        ' Also reached when GetWLBFolderID finds no folder, so a mailbox without the folder
        ' reports "Folder deleted".
        Return "Folder deleted"
    End Function

    ''' <summary>
    ''' Clears the folder's hidden extended property and returns the Outlook restart hint only when
    ''' the folder was hidden. If the folder is already visible or GetFolder returns Nothing, no
    ''' Return is reached and the function gives Nothing.
    ''' </summary>
    Public Function ShowWLBFolder(sMailbox As String) As String
        Try
            Dim wfolderId As FolderId
            wfolderId = GetWLBFolderID(sMailbox)

            If wfolderId Is Nothing Then
                Return "Folder not exist"
            End If

            Dim wfolder As Folder
            wfolder = ewsService.GetFolder(wfolderId)

            If wfolder IsNot Nothing Then
                If wfolder.IsHidden = True Then
                    ' Property list.
                    Dim folderPropertyList As List(Of [Property]) = New List(Of [Property])

                    ' Clear the hidden flag (to show the folder)
                    folderPropertyList.Add(New ExtendedProperty(FolderPropertyPath.IsHidden, "false"))

                    ' Call the update method.
                    ewsService.UpdateFolder(wfolderId, folderPropertyList)
                    Return "Done: Restart Outlook"
                End If
            End If
        Catch serviceRequestException As Independentsoft.Exchange.ServiceRequestException
            Return "SRE-Error: " + serviceRequestException.Message
        Catch ex As System.Net.WebException
            Return "Error: " + ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Sets the hidden property to "true". It mirrors ShowWLBFolder: it returns the restart hint
    ''' only when it made an update, and Nothing when the folder was already hidden.
    ''' </summary>
    Public Function HideWLBFolder(sMailbox As String) As String

        Try
            Dim wfolderId As FolderId
            wfolderId = GetWLBFolderID(sMailbox)

            If wfolderId Is Nothing Then
                Return "Folder not exist"
            End If

            Dim wfolder As Folder
            wfolder = ewsService.GetFolder(wfolderId)

            If wfolder IsNot Nothing Then
                If wfolder.IsHidden = False Then
                    ' Property list.
                    Dim folderPropertyList As List(Of [Property]) = New List(Of [Property])

                    ' Set the hidden flag (to hide the folder)
                    folderPropertyList.Add(New ExtendedProperty(FolderPropertyPath.IsHidden, "true"))

                    ' Call the update method.
                    ewsService.UpdateFolder(wfolderId, folderPropertyList)

                    Return "Done: Restart Outlook"
                End If
            End If
        Catch serviceRequestException As Independentsoft.Exchange.ServiceRequestException
            Return "SRE-Error: " + serviceRequestException.Message
        Catch ex As System.Net.WebException
            Return "Error: " + ex.Message
        End Try

    End Function

    Public Function WLBInboxMoveToWLB(sMailbox As String) As String
        Dim wfolderId As FolderId
        wfolderId = GetWLBFolderID(sMailbox)

        If wfolderId Is Nothing Then
            CreateWLBFolder(sMailbox)
            wfolderId = GetWLBFolderID(sMailbox)
            ' CreateWLBFolder returns service errors as text instead of throwing, so success is
            ' judged only by looking the ID up again.
            If wfolderId Is Nothing Then
                Return "Failed to Create WLBFolder"
            End If
        End If

        Dim wfolder As Folder
        ' Called outside the Try, so a service error here propagates instead of becoming an error
        ' string.
        wfolder = ewsService.GetFolder(wfolderId)

        Try

            Dim sendidbox As New Mailbox(sMailbox)

            Dim rootFolderid As New StandardFolderId(StandardFolder.Inbox, sendidbox)

            Dim iOffset As Integer = 0

            Do

                Dim startView As IndexedPageView = New IndexedPageView(iOffset, IndexBasePoint.Beginning, 100)
                Dim find As FindItemResponse = ewsService.FindItem(rootFolderid, MessagePropertyPath.AllPropertyPaths, startView)

                For i = 0 To find.Items.Count - 1
                    ' Unlike WLBMoveToInbox, a failed move is not caught per item; it ends the
                    ' whole loop through the outer Catch and returns the error text.
                    ewsService.MoveItem(find.Items(i).ItemId, wfolderId)
                Next

                ' Stops once the returned offset reaches TotalItemsInView. The moved items left
                ' the view, so the next start index is the offset less them.
                If (find.IndexedPagingOffset >= find.TotalItemsInView) Then
                    Exit Do
                Else
                    ' For an inbox of 250 items: the first page from offset 0 returns 100 and
                    ' reports offset 100, which is less than 250. All 100 move, so the next start
                    ' is 100 - 100 = 0. The second page repeats this against 150 items. The third
                    ' returns 50, reports offset 50 against a total of 50, and the loop exits.
                    iOffset = find.IndexedPagingOffset - find.Items.Count
                End If

            Loop

            Return "Done."
        Catch serviceRequestException As Independentsoft.Exchange.ServiceRequestException
            Return "SRE-Error: " + serviceRequestException.Message
        Catch ex As System.Net.WebException
            Return "Error: " + ex.Message
        End Try
    End Function

    Public Function MoveAppointmetsToAnotherFolder(sMailbox As String, sNewFolderName As String) As Boolean
        InitServiceMailbox()

        Dim wfromFolder As FolderId
        wfromFolder = GetMoveFolderID(sNewFolderName)
        Dim sendidbox As Mailbox
        Dim rootFolderid As StandardFolderId
        Dim wsToFolder As Folder
        Dim intitemsMessagesMoved As Integer

        If wfromFolder Is Nothing Then
            ' If no folder with that display name is found under the mailbox root, a
            ' calendar-class folder is created there through myServiceService and then looked up
            ' again. The function returns False if the lookup still fails.
            wsToFolder = New Folder(sNewFolderName, FolderClass.CalendarFolder)
            myServiceService.CreateFolder(wsToFolder, StandardFolder.MailboxRoot)
            wfromFolder = GetMoveFolderID(sNewFolderName)
            If wfromFolder Is Nothing Then
                Return False
            End If
        End If

        Dim wToFolderId As Folder = ewsService.GetFolder(wfromFolder)

        If wfromFolder Is Nothing Then
            Return False
        End If

        Dim wNewFolder As Folder = ewsService.GetFolder(sNewFolderName)
        intitemsMessagesMoved = 0

        Try
            sendidbox = New Mailbox(sMailbox)
            rootFolderid = New StandardFolderId(StandardFolder.Inbox, sendidbox)

            Log.Debug("MoveAppointmetsToAnotherFolder Items: " & intitemsMessagesMoved)
            Return True

        Catch serviceRequestException As Independentsoft.Exchange.ServiceRequestException
            Log.Error("MoveAppointmetsToAnotherFolder SRE-Error: " + serviceRequestException.Message)
            Return False
        Catch ex As System.Net.WebException
            Log.Error("MoveAppointmetsToAnotherFolder Error: " + ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The return value adds up the item count of every page read, counted before any move. In move
    ''' mode it is therefore the number of items tried, not the number moved. When
    ''' bJustShowItemsCount is True nothing moves, iMovedCount stays 0, and the offset advances a
    ''' full page each time.
    ''' </summary>
    Public Function WLBMoveToInbox(sMailbox As String, bJustShowItemsCount As Boolean) As Integer
        Dim wfromFolder As FolderId
        wfromFolder = GetWLBFolderID(sMailbox)

        If wfromFolder Is Nothing Then
            Return 0
        End If

        Dim wToFolderId As Folder = ewsService.GetFolder(wfromFolder)

        Dim intItemsMoved As Integer = 0

        Try

            Dim sendidbox As New Mailbox(sMailbox)

            Dim rootFolderid As New StandardFolderId(StandardFolder.Inbox, sendidbox)

            Dim iOffset As Integer = 0

            Do

                Dim startView As IndexedPageView = New IndexedPageView(iOffset, IndexBasePoint.Beginning, 100)
                Dim find As FindItemResponse = ewsService.FindItem(wfromFolder, MessagePropertyPath.AllPropertyPaths, startView)

                intItemsMoved += find.Items.Count

                Dim iMovedCount As Integer = 0
                If bJustShowItemsCount = False Then

                    For i = 0 To find.Items.Count - 1
                        Try
                            ewsService.MoveItem(find.Items(i).ItemId, rootFolderid)
                            iMovedCount += 1
                        Catch ex As Exception
                        End Try
                    Next

                End If

                If (find.IndexedPagingOffset >= find.TotalItemsInView) Then
                    Exit Do
                Else
                    ' For 150 items where 3 moves on the first page fail: the page reports offset
                    ' 100, iMovedCount is 97, and the next start is 3. That skips the three items
                    ' left at indexes 0 to 2. The second page returns the remaining 50 and reports
                    ' offset 53 against a total of 53, so the loop ends.
                    iOffset = find.IndexedPagingOffset - iMovedCount
                End If

            Loop

            Log.Debug("WLBMoveToInbox Items: " & intItemsMoved)

        Catch serviceRequestException As Independentsoft.Exchange.ServiceRequestException
            Log.Error("WLBMoveToInbox SRE-Error: " + serviceRequestException.Message)
        Catch ex As System.Net.WebException
            Log.Error("WLBMoveToInbox Error: " + ex.Message)
        End Try

        ' Returned even after a logged service or web error, holding the count from the pages read
        ' before the error.
        Return intItemsMoved

    End Function

    ''' <summary>
    ''' Every rule whose name starts with WlbFolderName (compared after ToLower on both sides)
    ''' overwrites the result fields, so when several rules match, the last one in the list wins.
    ''' </summary>
    Public Function GetWLBRule(sMailbox As String) As clsWorkLifeBalanceReturn
        Log.Trace("GetRule 1")

        Dim oReturn As New clsWorkLifeBalanceReturn
        oReturn.bError = False
        Dim rsp As GetRulesResponse

        rsp = Nothing
        Try
            ' Only a TimeoutException is handled here, giving bError with the exception text;
            ' other exceptions from GetRules propagate to the caller.
            rsp = ewsService.GetRules()
        Catch ex As TimeoutException
            Log.Error("TIMEOUT GetWLBRule Ex:" + ex.ToString)
            oReturn.bError = True
            oReturn.ResponceValue = ex.ToString
            Return oReturn
        End Try

        Try
            Log.Trace("GetWLBRule 2")
            Dim ruleIdentifier As String = String.Empty

            For index = 0 To rsp.Rules.Count - 1
                Log.Trace("GetWLBRule 3")
                Dim rule As Rule = rsp.Rules(index)
                If rule.DisplayName.ToLower.StartsWith(WlbFolderName.ToLower) Then
                    oReturn.IsExist = True
                    Log.Trace("GetWLBRule 4")
                    ruleIdentifier = rule.Id
                    oReturn.ItemID = rule.Id
                    Log.Debug("Rule found ID: " + ruleIdentifier)

                    If rsp.OutlookRuleBlobExists Then
                        Try
                            Log.Trace("OutlookRuleBlobExists: " + rule.DisplayName)
                            ' When the response reports an Outlook rule blob, the matching rule is
                            ' saved again with UpdateRule(rule, True) before it is read; a failure
                            ' here is only logged.
                            ewsService.UpdateRule(rule, True)
                            Log.Trace("OutlookRuleBlob removed")
                        Catch ex1 As Exception
                            Log.Error("GetWLBRule OutlookRuleBlobExists Ex:" + ex1.ToString)
                        End Try
                    End If

                    oReturn.ResponceValue = rule.DisplayName
                    oReturn.WLBStartDate = rule.Conditions.WithinDateRange.StartDate
                    oReturn.WLBReleaseDate = rule.Conditions.WithinDateRange.EndDate
                    oReturn.Priority = rule.Priority
                    If rule.Exceptions IsNot Nothing Then

                        ' AllowPrivate is set only when the rule's exception is private
                        ' sensitivity, which is the form CreateWLBRule writes when bAllowprivate
                        ' is True.
                        If rule.Exceptions.Sensitivity = Independentsoft.Exchange.Sensitivity.Private Then
                            oReturn.AllowPrivate = True
                        End If

                    End If

                End If
            Next

        Catch ex As Exception
            oReturn.bError = True
            oReturn.ResponceValue = ex.ToString
            Log.Error("GetWLBRule Ex:" + ex.ToString)
        End Try

        Return oReturn
    End Function

    ''' <summary>
    ''' Returns False when the folder cannot be found or created, or when building or sending the
    ''' rule throws.
    ''' </summary>
    Public Function CreateWLBRule(sMailbox As String, startdate As DateTime, enddate As DateTime, bAllowprivate As Boolean) As Boolean
        Log.Trace("CreateWLBRule 1")

        ' Runs first so that WLB rules are replaced, not duplicated. It sits outside the Try, so
        ' the ApplicationException thrown after the 30-second delete timeout aborts creation.
        DeleteWLBRule(sMailbox)

        Dim rule As New Independentsoft.Exchange.Rule
        ' The name starts with WlbFolderName so that GetWLBRule and DoWorkHandlerDeleteWLB, which
        ' match on that prefix, find the rule again.
        rule.DisplayName = WlbFolderName & " - " & sMailbox
        rule.Priority = 1

        Dim wfolderId As FolderId
        wfolderId = GetWLBFolderID(sMailbox)

        If wfolderId Is Nothing Then
            CreateWLBFolder(sMailbox)
            wfolderId = GetWLBFolderID(sMailbox)
            If wfolderId Is Nothing Then
                Return False
            End If
        End If

        Dim wfolder As Folder
        wfolder = ewsService.GetFolder(wfolderId)

        Dim ruleaction As New RuleActions
        ' The rule's only action is a move into the WLB folder; the date range set below decides
        ' which messages it applies to.
        ruleaction.MoveToFolder = wfolderId
        rule.Actions = ruleaction

        Try

            If rule.Conditions Is Nothing Then
                Log.Debug("CreateWLBRule: " & startdate.ToString & " - " & enddate.ToString)
                rule.Conditions = New RuleConditions
            End If

            Dim rulecondition As New RulePredicateDateRange
            rulecondition.StartDate = startdate
            rulecondition.EndDate = enddate
            rule.Conditions.WithinDateRange = rulecondition
            Log.Trace("CONDITION SET CreateWLBRule")

            If bAllowprivate = True Then
                If rule.Exceptions Is Nothing Then
                    rule.Exceptions = New RuleExceptions
                End If

                ' Private-sensitivity messages are an exception to the rule, so they stay in the
                ' inbox during the period.
                rule.Exceptions.Sensitivity = Independentsoft.Exchange.Sensitivity.Private
            End If

            rule.IsEnabled = True
            Log.Trace("CreateWLBRule 2")
            ewsService.CreateRule(rule, True)

            Return True
        Catch ex As Exception
            Log.Error("ERROR CreateWLBRule: " + ex.Message)
            Return False
        End Try

    End Function

    Public Function DeleteWLBRule(sMailbox As String) As Boolean
        Log.Trace("DeleteDelegate over BGW")
        Return DoWorkDeleteWLB(sMailbox)
    End Function

    Private Delegate Function WorkWLBDelete(ByVal arg As String) As Boolean
    ''' <summary>
    ''' Runs DoWorkHandlerDeleteWLB on a thread-pool thread through delegate BeginInvoke and waits
    ''' up to 30000 ms. On timeout the mailbox is added to NotCompletedUsersWLBDelete and an
    ''' ApplicationException is thrown while the worker keeps running. Otherwise EndInvoke returns
    ''' the handler's result or rethrows its exception.
    ''' </summary>
    Public Function DoWorkDeleteWLB(ByVal arg As String) As Boolean
        Dim worker As New WorkWLBDelete(AddressOf DoWorkHandlerDeleteWLB)

        Dim async As IAsyncResult = worker.BeginInvoke(arg, Nothing, Nothing)

        If Not async.IsCompleted Then
            async.AsyncWaitHandle.WaitOne(30000, True)
            If Not async.IsCompleted Then
                NotCompletedUsersWLBDelete.Add(arg)

                Throw New ApplicationException("ERROR - Timeout DoWorkDeleteWLB CHECK/DELETE corrupt rules for user: " & arg)
            End If
        End If

        Return worker.EndInvoke(async)
    End Function
    Private Function DoWorkHandlerDeleteWLB(ByVal arg As String) As Boolean
        Dim rsp As GetRulesResponse

        rsp = Nothing
        Try
            rsp = ewsService.GetRules()
        Catch ex As TimeoutException
            ' A timeout while fetching rules returns False here instead of propagating to
            ' DoWorkDeleteWLB.
            Return False
        End Try

        Try
            If NotCompletedUsersWLBDelete IsNot Nothing Then
                ' A mailbox listed in NotCompletedUsersWLB is taken off that list, and the call
                ' returns False without touching any rule.
                If NotCompletedUsersWLB.Contains(arg) Then
                    NotCompletedUsersWLB.Remove(arg)

                    Return False
                End If
            End If

            Dim ruleIdentifier As String = String.Empty
            For index = 0 To rsp.Rules.Count - 1
                Dim rule As Rule = rsp.Rules(index)
                ' Deletes every rule with the WLB prefix, not only the first, using the same
                ' case-insensitive test as GetWLBRule.
                If rule.DisplayName.ToLower.StartsWith(WlbFolderName.ToLower) Then
                    ruleIdentifier = rule.Id
                    If rsp.OutlookRuleBlobExists Then
                        Try
                            ewsService.UpdateRule(rule, True)
                        Catch ex1 As Exception
                        End Try
                    End If

                    ewsService.DeleteRule(ruleIdentifier)
                End If
            Next
            ' An exception inside the loop goes to the empty Catch below, and the function then
            ' returns Boolean's default False.
            Return True

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Searches by display name among the folders FindFolder returns for the mailbox root of
    ''' myServiceService, not ewsService. Returns Nothing when no folder matches or when a service
    ''' or web error is logged.
    ''' </summary>
    Private Function GetMoveFolderID(sFolder As String) As Independentsoft.Exchange.FolderId
        Try
            Dim foldersrc_rsp As FindFolderResponse

            foldersrc_rsp = myServiceService.FindFolder(StandardFolder.MailboxRoot)
            For index = 0 To foldersrc_rsp.Folders.Count - 1
                If foldersrc_rsp.Folders(index).DisplayName = sFolder Then
                    Return foldersrc_rsp.Folders(index).FolderId
                End If
            Next
        Catch serviceRequestException As Independentsoft.Exchange.ServiceRequestException
            Log.Error("SRE-Error: " + serviceRequestException.Message)
        Catch ex As System.Net.WebException
            Log.Error("Error: " + ex.Message)
        End Try

        Return Nothing
    End Function

#End Region

End Class

''' <summary>
''' Carries GetWLBRule's result. On failure, bError is set and ResponceValue holds the exception
''' text. Otherwise ResponceValue is the matched rule's display name, and the two dates come from
''' its WithinDateRange condition.
''' </summary>
Public Class clsWorkLifeBalanceReturn

    Public Property IsExist As Boolean
    Public Property ItemsInFolder As Long
    Public Property bError As Boolean
    Public Property ResponceValue As String
    Public Property WLBStartDate As DateTime
    Public Property WLBReleaseDate As DateTime
    Public Property Priority As Integer
    Public Property ItemID As String
    Public Property AllowPrivate As Boolean

End Class
