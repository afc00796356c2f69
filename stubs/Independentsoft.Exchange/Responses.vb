' Stand-in for the commercial EWS client library and the Exchange server behind it, written from
' this project's callers: responses, out-of-office settings, rules, delegates and options.

Namespace Independentsoft.Exchange

    Public Class Response
        Public Property ResponseCode As ResponseCode = ResponseCode.NoError
        Public Property [Message] As String
        Public Property ServerVersionInfo As New ServerVersionInfo
    End Class

    Public Class FindItemResponse
        Inherits Response
        Public Property Items As IList(Of Item) = New List(Of Item)
        ''' <summary>Offset of the first item not returned (offset + returned).</summary>
        Public Property IndexedPagingOffset As Integer
        Public Property TotalItemsInView As Integer
    End Class

    Public Class FindFolderResponse
        Inherits Response
        Public Property Folders As IList(Of Folder) = New List(Of Folder)
    End Class

    Public Class ItemInfoResponse
        Inherits Response
        Public Property Items As IList(Of Item) = New List(Of Item)
    End Class

    ''' <summary>The id (with its new change key) of an updated item.</summary>
    Public Class UpdateItemResponse
        Inherits ItemId

        Public Sub New(id As String, changeKey As String)
            MyBase.New(id, changeKey)
        End Sub
    End Class

    Public Class GetServerTimeZonesResponse
        Inherits Response
        Public Property TimeZoneDefinitions As IList(Of TimeZoneDefinition) = New List(Of TimeZoneDefinition)
    End Class

    Public Class ResolveNamesResponse
        Inherits Response
        Public Property Resolutions As IList(Of Resolution) = New List(Of Resolution)
    End Class

    Public Class Resolution
        Public Property Mailbox As Mailbox
        Public Property Contact As Contact
    End Class

#Region "Out of office"

    <Serializable>
    Public Class ReplyBody
        Public Property Message As String
        Public Property Language As String

        Public Sub New()
        End Sub

        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    <Serializable>
    Public Class TimeDuration
        Public Property StartTime As DateTime
        Public Property EndTime As DateTime

        Public Sub New()
        End Sub

        Public Sub New(startTime As DateTime, endTime As DateTime)
            Me.StartTime = startTime
            Me.EndTime = endTime
        End Sub
    End Class

    ''' <summary>Out-of-office settings. Duration times are UTC.</summary>
    <Serializable>
    Public Class OutOfOffice
        Public Property State As OutOfOfficeState = OutOfOfficeState.Disabled
        Public Property ExternalAudience As ExternalAudience = ExternalAudience.All
        Public Property Duration As TimeDuration
        Public Property InternalReply As ReplyBody = New ReplyBody
        Public Property ExternalReply As ReplyBody = New ReplyBody

        Public Sub New()
        End Sub
    End Class

    Public Class OutOfOfficeResponse
        Inherits Response
        Public Property OutOfOffice As OutOfOffice
    End Class

#End Region

#Region "Rules"

    <Serializable>
    Public Class RulePredicateDateRange
        Public Property StartDate As DateTime
        Public Property EndDate As DateTime

        Public Sub New()
        End Sub
    End Class

    <Serializable>
    Public Class RuleActions
        Public Property Delete As Boolean
        Public Property ForwardAsAttachmentToRecipients As List(Of Mailbox) = New List(Of Mailbox)
        Public Property ForwardToRecipients As List(Of Mailbox) = New List(Of Mailbox)
        Public Property RedirectToRecipients As List(Of Mailbox) = New List(Of Mailbox)
        Public Property MoveToFolder As FolderId

        Public Sub New()
        End Sub
    End Class

    <Serializable>
    Public Class RuleConditions
        Public Property SentToAddresses As List(Of Mailbox) = New List(Of Mailbox)
        Public Property SentToOrCcMe As Boolean
        Public Property WithinDateRange As RulePredicateDateRange

        Public Sub New()
        End Sub
    End Class

    <Serializable>
    Public Class RuleExceptions
        Public Property ContainsSenderStrings As List(Of String) = New List(Of String)
        Public Property IsMeetingRequest As Boolean
        Public Property Sensitivity As Sensitivity
        Public Property SentToAddresses As List(Of Mailbox) = New List(Of Mailbox)

        Public Sub New()
        End Sub
    End Class

    <Serializable>
    Public Class Rule
        Public Property Id As String
        Public Property DisplayName As String
        Public Property Priority As Integer
        Public Property IsEnabled As Boolean
        Public Property IsExist As Boolean
        Public Property Actions As RuleActions
        Public Property Conditions As RuleConditions
        Public Property Exceptions As RuleExceptions

        Public Sub New()
        End Sub

        Public Overrides Function ToString() As String
            Return DisplayName
        End Function

#Region "Store form"

        Friend Function ToElement() As XElement
            Dim e As New XElement("rule",
                New XAttribute("id", If(Id, "")),
                New XAttribute("name", If(DisplayName, "")),
                New XAttribute("priority", Priority),
                New XAttribute("enabled", Item.BoolText(IsEnabled)))
            If Actions IsNot Nothing Then
                Dim a As New XElement("actions", New XAttribute("delete", Item.BoolText(Actions.Delete)))
                AddMailboxes(a, "forwardAsAttachment", Actions.ForwardAsAttachmentToRecipients)
                AddMailboxes(a, "forward", Actions.ForwardToRecipients)
                AddMailboxes(a, "redirect", Actions.RedirectToRecipients)
                If Actions.MoveToFolder IsNot Nothing Then a.Add(New XElement("moveToFolder", Actions.MoveToFolder.Id))
                e.Add(a)
            End If
            If Conditions IsNot Nothing Then
                Dim c As New XElement("conditions", New XAttribute("sentToOrCcMe", Item.BoolText(Conditions.SentToOrCcMe)))
                AddMailboxes(c, "sentTo", Conditions.SentToAddresses)
                AddRange(c, Conditions.WithinDateRange)
                e.Add(c)
            End If
            If Exceptions IsNot Nothing Then
                Dim x As New XElement("exceptions",
                    New XAttribute("isMeetingRequest", Item.BoolText(Exceptions.IsMeetingRequest)),
                    New XAttribute("sensitivity", Exceptions.Sensitivity.ToString()))
                AddMailboxes(x, "sentTo", Exceptions.SentToAddresses)
                If Exceptions.ContainsSenderStrings IsNot Nothing Then
                    For Each s In Exceptions.ContainsSenderStrings
                        x.Add(New XElement("senderString", s))
                    Next
                End If
                e.Add(x)
            End If
            Return e
        End Function

        Friend Shared Function FromElement(e As XElement) As Rule
            Dim r As New Rule With {
                .Id = e.Attribute("id").Value,
                .DisplayName = e.Attribute("name").Value,
                .Priority = CInt(e.Attribute("priority").Value),
                .IsEnabled = e.Attribute("enabled").Value = "true",
                .IsExist = True
            }
            Dim a As XElement = e.Element("actions")
            If a IsNot Nothing Then
                r.Actions = New RuleActions With {.Delete = a.Attribute("delete").Value = "true"}
                ReadMailboxes(a, "forwardAsAttachment", r.Actions.ForwardAsAttachmentToRecipients)
                ReadMailboxes(a, "forward", r.Actions.ForwardToRecipients)
                ReadMailboxes(a, "redirect", r.Actions.RedirectToRecipients)
                If a.Element("moveToFolder") IsNot Nothing Then r.Actions.MoveToFolder = New FolderId(a.Element("moveToFolder").Value)
            End If
            Dim c As XElement = e.Element("conditions")
            If c IsNot Nothing Then
                r.Conditions = New RuleConditions With {.SentToOrCcMe = c.Attribute("sentToOrCcMe").Value = "true"}
                ReadMailboxes(c, "sentTo", r.Conditions.SentToAddresses)
                r.Conditions.WithinDateRange = ReadRange(c)
            End If
            Dim x As XElement = e.Element("exceptions")
            If x IsNot Nothing Then
                r.Exceptions = New RuleExceptions With {
                    .IsMeetingRequest = x.Attribute("isMeetingRequest").Value = "true",
                    .Sensitivity = Appointment.ParseEnum(Of Sensitivity)(x.Attribute("sensitivity").Value)
                }
                ReadMailboxes(x, "sentTo", r.Exceptions.SentToAddresses)
                For Each s In x.Elements("senderString")
                    r.Exceptions.ContainsSenderStrings.Add(s.Value)
                Next
            End If
            Return r
        End Function

        Private Shared Sub AddMailboxes(parent As XElement, name As String, list As List(Of Mailbox))
            If list Is Nothing Then Return
            For Each m In list
                If m Is Nothing Then Continue For
                Dim me1 As New XElement(name, If(m.EmailAddress, ""))
                If m.Name IsNot Nothing Then me1.Add(New XAttribute("name", m.Name))
                parent.Add(me1)
            Next
        End Sub

        Private Shared Sub ReadMailboxes(parent As XElement, name As String, list As List(Of Mailbox))
            For Each m In parent.Elements(name)
                Dim mb As New Mailbox(m.Value)
                If m.Attribute("name") IsNot Nothing Then mb.Name = m.Attribute("name").Value
                list.Add(mb)
            Next
        End Sub

        Private Shared Sub AddRange(parent As XElement, range As RulePredicateDateRange)
            If range Is Nothing Then Return
            parent.Add(New XElement("withinDateRange",
                New XAttribute("start", ExchangeStore.DateToText(range.StartDate)),
                New XAttribute("end", ExchangeStore.DateToText(range.EndDate))))
        End Sub

        Private Shared Function ReadRange(parent As XElement) As RulePredicateDateRange
            Dim w As XElement = parent.Element("withinDateRange")
            If w Is Nothing Then Return Nothing
            Return New RulePredicateDateRange With {
                .StartDate = ExchangeStore.TextToDate(w.Attribute("start").Value),
                .EndDate = ExchangeStore.TextToDate(w.Attribute("end").Value)
            }
        End Function

#End Region
    End Class

    Public Class GetRulesResponse
        Inherits Response
        Public Property Rules As IList(Of Rule) = New List(Of Rule)
        ''' <summary>Always False here: the store keeps no client-side rule blob.</summary>
        Public Property OutlookRuleBlobExists As Boolean
    End Class

#End Region

#Region "Delegates"

    Public Class UserId
        Public Property DisplayName As String
        Public Property PrimarySmtpAddress As String
    End Class

    Public Class DelegateUser
        Public Property UserId As UserId
    End Class

    Public Class DelegateUserResponse
        Inherits Response
        Public Property DelegateUser As DelegateUser
    End Class

    Public Class DelegateResponse
        Inherits Response
        Public Property DelegateUserResponses As IList(Of DelegateUserResponse) = New List(Of DelegateUserResponse)
    End Class

#End Region

#Region "Availability"

    Public Class CalendarEvent
        Public Property Id As String
        Public Property Subject As String
        Public Property Location As String
        Public Property StartTime As DateTime
        Public Property EndTime As DateTime
        Public Property LegacyFreeBusyStatus As LegacyFreeBusy
    End Class

    Public Class FreeBusyView
        Public Property CalendarEvents As IList(Of CalendarEvent) = New List(Of CalendarEvent)
    End Class

    Public Class FreeBusyResponse
        Inherits Response
        Public Property FreeBusyView As New FreeBusyView
    End Class

    Public Class AvailabilityResponse
        Inherits Response
        Public Property FreeBusyResponses As IList(Of FreeBusyResponse) = New List(Of FreeBusyResponse)
    End Class

#End Region

    ''' <summary>Web-access options of a mailbox (kept for the lifetime of the process).</summary>
    Public Class OwaOptions
        Public Property AlwaysShowBcc As Boolean
        Public Property AlwaysShowFrom As Boolean
        Public Property AutoAddSignature As Boolean
        Public Property AutoAddSignatureOnReply As Boolean
        Public Property CheckNameInContactsFirst As Boolean
        Public Property ComposeMarkup As String
        Public Property ConversationSortOrder As String
        Public Property DateFormat As String
        Public Property EmptyDeletedItemsOnLogoff As Boolean
        Public Property EnableReminders As Boolean
        Public Property FirstWeekOfYear As String
        Public Property FontColor As String
        Public Property FontFlags As String
        Public Property FontName As String
        Public Property FontSize As Integer
        Public Property FormatBarState As String
        Public Property HideDeletedItems As Boolean
        Public Property HourIncrement As Integer
        Public Property IsOptimizedForAccessibility As Boolean
        Public Property IsQuicklinksBarVisible As Boolean
        Public Property MarkAsReadDelayTime As Integer
        Public Property NewItemNotify As String
        Public Property NextSelection As String
        Public Property PreviewMarkAsRead As String
        Public Property ReadReceipt As String
        Public Property SendAsItemsCopiedTo As String
        Public Property SendOnBehalfOfCopiedTo As String
        Public Property ShowTreeInListView As Boolean
        Public Property ShowWeekNumbers As Boolean
        Public Property SignatureHtml As String
        Public Property SignatureText As String
        Public Property SpellingCheckBeforeSend As Boolean
        Public Property SpellingDictionaryLanguage As String
        Public Property SpellingIgnoreMixedDigits As Boolean
        Public Property SpellingIgnoreUpperCase As Boolean
        Public Property ThemeStorageId As String
        Public Property TimeFormat As String
        Public Property TimeZone As String
        Public Property WeekStartDay As String

        Public Sub New()
        End Sub
    End Class

End Namespace
