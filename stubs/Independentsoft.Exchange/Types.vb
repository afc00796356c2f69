' Stand-in for the commercial EWS client library and the Exchange server behind it, written from
' this project's callers: enumerations, ids, property paths, restrictions and views.
Imports System.Globalization

Namespace Independentsoft.Exchange

#Region "Enumerations"

    Public Enum RequestServerVersion
        Exchange2007_SP1 = 0
        Exchange2010 = 1
        Exchange2010_SP1 = 2
        Exchange2010_SP2 = 3
        Exchange2013 = 4
        Exchange2013_SP1 = 5
        Exchange2016 = 6
    End Enum

    Public Enum StandardFolder
        Root
        MailboxRoot
        MessageFolderRoot
        Inbox
        Calendar
        Contacts
        Tasks
        PublicFolders
        PublicFoldersRoot
    End Enum

    Public Enum BodyType
        HTML = 0
        Text = 1
        PlainText = 1
    End Enum

    Public Enum BusyStatus
        Free
        Tentative
        Busy
        OutOfOffice
        NoData
    End Enum

    Public Enum MeetingStatus
        None = 0
        IsMeeting = 1
        IsReceived = 2
        IsCanceled = 4
        Provisional = 8
        IsOutOfDate = 16
    End Enum

    Public Enum ResponseStatus
        Unknown
        Organizer
        Tentative
        Accepted
        Declined
        NotResponded
    End Enum

    ''' <summary>Master, MasterAppointment and RecurringMaster name the same value.</summary>
    Public Enum InstanceType
        [Single] = 0
        Occurrence = 1
        Exception = 2
        Master = 3
        MasterAppointment = 3
        RecurringMaster = 3
    End Enum

    Public Enum FolderClass
        MailFolder
        CalendarFolder
        ContactsFolder
        TasksFolder
    End Enum

    Public Enum FileAsMapping
        None
        LastCommaFirst
        FirstSpaceLast
        LastSpaceFirst
        Company
        Surname
    End Enum

    Public Enum ContainmentMode
        FullString
        Prefixed
        Substring
    End Enum

    Public Enum ContainmentComparison
        Exact
        IgnoreCase
    End Enum

    Public Enum IndexBasePoint
        Beginning
        [End]
    End Enum

    Public Enum DeleteType
        HardDelete
        SoftDelete
        MoveToDeletedItems
    End Enum

    Public Enum SendMeetingInvitations
        SendToNone
        SendOnlyToAll
        SendToAllAndSaveCopy
    End Enum

    Public Enum OutOfOfficeState
        Disabled = 0
        Enabled = 1
        Scheduled = 2
        None = 3
    End Enum

    ''' <summary>Known and KnownOnly name the same value.</summary>
    Public Enum ExternalAudience
        None = 0
        Known = 1
        KnownOnly = 1
        All = 2
    End Enum

    Public Enum ResponseCode
        NoError = 0
        ErrorItemNotFound
        ErrorMailboxNotFound
        MailboxUpgrade
    End Enum

    Public Enum ResolveNamesSearchScope
        ActiveDirectory
        ActiveDirectoryContacts
        Contacts
        ContactsActiveDirectory
    End Enum

    Public Enum Sensitivity
        Normal
        Personal
        [Private]
        Confidential
    End Enum

    Public Enum StandardPropertySet
        PublicStrings
        Common
        Address
        Appointment
        Task
    End Enum

    Public Enum MapiPropertyType
        [String]
        [Integer]
        [Boolean]
        SystemTime
    End Enum

    Public Enum FreeBusyViewType
        None
        FreeBusy
        Detailed
    End Enum

    Public Enum LegacyFreeBusy
        Free
        Tentative
        Busy
        OutOfOffice
        NoData
    End Enum

    Public Enum StandardTimeZone
        CentralEuropeanTimeZone
    End Enum

    ''' <summary>The days of a weekly recurrence, numbered as System.DayOfWeek.</summary>
    Public Enum DayOfWeek
        Sunday
        Monday
        Tuesday
        Wednesday
        Thursday
        Friday
        Saturday
    End Enum

#End Region

#Region "Identities and ids"

    <Serializable>
    Public Class Mailbox
        Public Property Name As String
        Public Property EmailAddress As String

        Public Sub New()
        End Sub

        Public Sub New(emailAddress As String)
            Me.EmailAddress = emailAddress
        End Sub

        Public Overrides Function ToString() As String
            Return EmailAddress
        End Function
    End Class

    Public Class Identity
        Public Property PrimarySmtpAddress As String

        Public Sub New(primarySmtpAddress As String)
            Me.PrimarySmtpAddress = primarySmtpAddress
        End Sub
    End Class

    Public Class OAuthToken
        Public Property Token As String

        Public Sub New(token As String)
            Me.Token = token
        End Sub
    End Class

    <Serializable>
    Public Class ItemId
        Public Property Id As String
        Public Property ChangeKey As String

        Public Sub New()
        End Sub

        Public Sub New(id As String, changeKey As String)
            Me.Id = id
            Me.ChangeKey = changeKey
        End Sub

        Public Overrides Function ToString() As String
            Return Id
        End Function
    End Class

    ''' <summary>Names one occurrence (Index from 1) of the recurring master with this id.</summary>
    <Serializable>
    Public Class OccurrenceItemId
        Inherits ItemId
        Public Property Index As Integer

        Public Sub New(recurringMasterId As String, changeKey As String)
            MyBase.New(recurringMasterId, changeKey)
        End Sub
    End Class

    ''' <summary>Names the recurring master of the occurrence (or master) with this id.</summary>
    <Serializable>
    Public Class RecurringMasterItemId
        Inherits ItemId

        Public Sub New(occurrenceId As String, changeKey As String)
            MyBase.New(occurrenceId, changeKey)
        End Sub
    End Class

    <Serializable>
    Public Class FolderId
        Public Property Id As String
        Public Property ChangeKey As String

        Public Sub New()
        End Sub

        Public Sub New(id As String)
            Me.Id = id
        End Sub

        Public Shared Widening Operator CType(folder As StandardFolder) As FolderId
            Return New StandardFolderId(folder)
        End Operator

        Public Overrides Function ToString() As String
            Return Id
        End Function
    End Class

    ''' <summary>A well-known folder of a mailbox; without a mailbox, of the service's mailbox.</summary>
    <Serializable>
    Public Class StandardFolderId
        Inherits FolderId
        Public Property Folder As StandardFolder
        Public Property Mailbox As Mailbox

        Public Sub New(folder As StandardFolder)
            Me.Folder = folder
        End Sub

        Public Sub New(folder As StandardFolder, mailbox As Mailbox)
            Me.Folder = folder
            Me.Mailbox = mailbox
        End Sub

        Public Overrides Function ToString() As String
            Return Folder.ToString()
        End Function
    End Class

    Public Class MailboxData
        Public Property Email As Mailbox

        Public Sub New(emailAddress As String)
            Email = New Mailbox(emailAddress)
        End Sub
    End Class

#End Region

#Region "Property paths"

    Public Class PropertyPath
        Friend ReadOnly Name As String

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>A named extended property (by name in a property set).</summary>
    Public Class PropertyName
        Inherits PropertyPath
        Public ReadOnly Property PropertySet As StandardPropertySet
        Public ReadOnly Property Type As MapiPropertyType

        Public Sub New(name As String, propertySet As StandardPropertySet, type As MapiPropertyType)
            MyBase.New(name)
            Me.PropertySet = propertySet
            Me.Type = type
        End Sub
    End Class

    Public NotInheritable Class ItemPropertyPath
        Private Sub New()
        End Sub
        Public Shared ReadOnly Subject As New PropertyPath("Subject")
        Public Shared ReadOnly Comment As New PropertyPath("Comment")
        Public Shared ReadOnly BodyPlainText As New PropertyPath("BodyPlainText")
        Public Shared ReadOnly HasAttachments As New PropertyPath("HasAttachments")
        Public Shared ReadOnly AllPropertyPaths As IList(Of PropertyPath) = New List(Of PropertyPath) From {Subject, Comment, BodyPlainText, HasAttachments}
    End Class

    Public NotInheritable Class AppointmentPropertyPath
        Private Sub New()
        End Sub
        Public Shared ReadOnly StartTime As New PropertyPath("StartTime")
        Public Shared ReadOnly EndTime As New PropertyPath("EndTime")
        Public Shared ReadOnly StartTimeZone As New PropertyPath("StartTimeZone")
        Public Shared ReadOnly EndTimeZone As New PropertyPath("EndTimeZone")
        Public Shared ReadOnly InstanceType As New PropertyPath("InstanceType")
        Public Shared ReadOnly IsAllDayEvent As New PropertyPath("IsAllDayEvent")
        Public Shared ReadOnly IsRecurring As New PropertyPath("IsRecurring")
        Public Shared ReadOnly Location As New PropertyPath("Location")
        Public Shared ReadOnly Recurrence As New PropertyPath("Recurrence")
        Public Shared ReadOnly RecurrenceEnd As New PropertyPath("RecurrenceEnd")
        Public Shared ReadOnly RecurrenceId As New PropertyPath("RecurrenceId")
        Public Shared ReadOnly RecurrencePattern As New PropertyPath("RecurrencePattern")
        Public Shared ReadOnly RecurrenceStart As New PropertyPath("RecurrenceStart")
        Public Shared ReadOnly AllPropertyPaths As IList(Of PropertyPath) = New List(Of PropertyPath) From {
            ItemPropertyPath.Subject, ItemPropertyPath.Comment, ItemPropertyPath.BodyPlainText, StartTime, EndTime,
            StartTimeZone, EndTimeZone, InstanceType, IsAllDayEvent, IsRecurring, Location, Recurrence}
    End Class

    Public NotInheritable Class ContactPropertyPath
        Private Sub New()
        End Sub
        Public Shared ReadOnly AssistantName As New PropertyPath("AssistantName")
        Public Shared ReadOnly BusinessPhone As New PropertyPath("BusinessPhone")
        Public Shared ReadOnly CompanyName As New PropertyPath("CompanyName")
        Public Shared ReadOnly Email1Address As New PropertyPath("Email1Address")
        Public Shared ReadOnly Email1DisplayAs As New PropertyPath("Email1DisplayAs")
        Public Shared ReadOnly Email1DisplayName As New PropertyPath("Email1DisplayName")
        Public Shared ReadOnly GivenName As New PropertyPath("GivenName")
        Public Shared ReadOnly Surname As New PropertyPath("Surname")
        Public Shared ReadOnly AllPropertyPaths As IList(Of PropertyPath) = New List(Of PropertyPath) From {
            ItemPropertyPath.Subject, ItemPropertyPath.BodyPlainText, AssistantName, BusinessPhone, CompanyName,
            Email1Address, Email1DisplayAs, Email1DisplayName, GivenName, Surname}
    End Class

    Public NotInheritable Class MessagePropertyPath
        Private Sub New()
        End Sub
        Public Shared ReadOnly IsRead As New PropertyPath("IsRead")
        Public Shared ReadOnly ReceivedTime As New PropertyPath("ReceivedTime")
        Public Shared ReadOnly AllPropertyPaths As IList(Of PropertyPath) = New List(Of PropertyPath) From {
            ItemPropertyPath.Subject, ItemPropertyPath.BodyPlainText, ItemPropertyPath.HasAttachments, IsRead, ReceivedTime}
    End Class

    Public NotInheritable Class FolderPropertyPath
        Private Sub New()
        End Sub
        Public Shared ReadOnly DisplayName As New PropertyPath("DisplayName")
        Public Shared ReadOnly FolderClass As New PropertyPath("FolderClass")
        Public Shared ReadOnly IsHidden As New PropertyPath("IsHidden")
        Public Shared ReadOnly AllPropertyPaths As IList(Of PropertyPath) = New List(Of PropertyPath) From {DisplayName, FolderClass, IsHidden}
    End Class

#End Region

#Region "Property values"

    ''' <summary>A value for UpdateItem / UpdateFolder.</summary>
    Public Class [Property]
        Public ReadOnly Property PropertyPath As PropertyPath
        Public Property Value As String
        Friend TimeZone As TimeZoneDefinition

        Public Sub New(propertyPath As PropertyPath, value As String)
            Me.PropertyPath = propertyPath
            Me.Value = value
        End Sub

        Public Sub New(propertyPath As PropertyPath, value As TimeZoneDefinition)
            Me.PropertyPath = propertyPath
            Me.TimeZone = value
            If value IsNot Nothing Then Me.Value = value.Id
        End Sub
    End Class

    ''' <summary>An extended property value (read back by PropertyName) or a folder flag.</summary>
    <Serializable>
    Public Class ExtendedProperty
        Inherits [Property]

        Public Sub New(propertyName As PropertyName, value As String)
            MyBase.New(propertyName, value)
        End Sub

        Public Sub New(propertyPath As PropertyPath, value As String)
            MyBase.New(propertyPath, value)
        End Sub
    End Class

    Public Class ExtendedPropertyList
        Inherits List(Of ExtendedProperty)

        ''' <summary>The property with this name, or Nothing.</summary>
        Default Public Overloads ReadOnly Property Item(name As PropertyName) As ExtendedProperty
            Get
                For Each p In Me
                    ' Only the name is compared, ordinally, so a property from another property
                    ' set or of another type with the same name, or a folder flag stored under
                    ' that name, is returned too; Exchange tells extended properties apart by
                    ' property set, name and type together.
                    If p.PropertyPath IsNot Nothing AndAlso String.Equals(p.PropertyPath.Name, name.Name, StringComparison.Ordinal) Then Return p
                Next
                Return Nothing
            End Get
        End Property
    End Class

    <Serializable>
    Public Class Body
        Public Property Text As String
        Public Property Type As BodyType = BodyType.HTML

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            Me.Text = text
        End Sub

        Public Sub New(text As String, type As BodyType)
            Me.Text = text
            Me.Type = type
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    <Serializable>
    Public Class TimeZoneDefinition
        Public Property Id As String
        Public Property Name As String

        Public Sub New()
        End Sub

        Public Sub New(id As String, name As String)
            Me.Id = id
            Me.Name = name
        End Sub

        Public Overrides Function ToString() As String
            Return Id
        End Function
    End Class

    Public Class SerializableTimeZone
        Public Property TimeZone As StandardTimeZone

        Public Sub New(timeZone As StandardTimeZone)
            Me.TimeZone = timeZone
        End Sub
    End Class

    ''' <summary>
    ''' A recurrence: its pattern (daily or weekly) and its range (start date to end date). A series
    ''' made with a recurrence without both has one occurrence, the master's own dates.
    ''' </summary>
    <Serializable>
    Public Class Recurrence
        Public Property Pattern As RecurrencePattern
        Public Property Range As RecurrenceRange

        ''' <summary>The starts of the occurrences of a series whose master starts at first.</summary>
        Friend Function Starts(first As DateTime) As List(Of DateTime)
            Dim result As New List(Of DateTime)
            Dim dates As EndDateRecurrenceRange = TryCast(Range, EndDateRecurrenceRange)
            ' Exchange also expands series with numbered and no-end ranges, but here any range
            ' other than an end-date one, or a missing pattern, gives only the master's own start.
            If Pattern Is Nothing OrElse dates Is Nothing Then
                result.Add(first)
                Return result
            End If
            Dim day As DateTime = dates.StartDate.Date
            Do While day <= dates.EndDate.Date
                If Pattern.Occurs(day, dates.StartDate.Date) Then result.Add(day.Add(first.TimeOfDay))
                day = day.AddDays(1)
            Loop
            Return result
        End Function

        Friend Sub WriteTo(rec As ItemRecord)
            rec.SetProp("Recurrence", "true")
            If Pattern IsNot Nothing Then
                Dim weekly As WeeklyRecurrencePattern = TryCast(Pattern, WeeklyRecurrencePattern)
                rec.SetProp("RecurrencePattern", If(weekly Is Nothing, "Daily", "Weekly"))
                rec.SetProp("RecurrenceInterval", Pattern.Interval.ToString(CultureInfo.InvariantCulture))
                If weekly IsNot Nothing Then rec.SetProp("RecurrenceDays", String.Join(",", weekly.DaysOfWeek))
            End If
            Dim dates As EndDateRecurrenceRange = TryCast(Range, EndDateRecurrenceRange)
            If dates IsNot Nothing Then
                rec.SetProp("RecurrenceStart", dates.StartDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
                rec.SetProp("RecurrenceEnd", dates.EndDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
            End If
        End Sub

        Friend Shared Function FromRecord(rec As ItemRecord) As Recurrence
            Dim result As New Recurrence
            Dim interval As Integer = CInt(If(rec.GetProp("RecurrenceInterval"), "1"))
            Select Case rec.GetProp("RecurrencePattern")
                Case "Daily"
                    result.Pattern = New DailyRecurrencePattern(interval)
                Case "Weekly"
                    result.Pattern = New WeeklyRecurrencePattern(interval, rec.GetProp("RecurrenceDays").Split(","c).Select(Function(d) CType([Enum].Parse(GetType(DayOfWeek), d), DayOfWeek)).ToList())
            End Select
            If rec.GetProp("RecurrenceEnd") IsNot Nothing Then
                result.Range = New EndDateRecurrenceRange(DateTime.Parse(rec.GetProp("RecurrenceStart"), CultureInfo.InvariantCulture), DateTime.Parse(rec.GetProp("RecurrenceEnd"), CultureInfo.InvariantCulture))
            End If
            Return result
        End Function
    End Class

    ''' <summary>How often a series recurs: every Interval days or weeks.</summary>
    <Serializable>
    Public MustInherit Class RecurrencePattern
        Friend ReadOnly Interval As Integer

        Protected Sub New(interval As Integer)
            Me.Interval = Math.Max(1, interval)
        End Sub

        ''' <summary>Whether the series starting on start has an occurrence on day.</summary>
        Friend MustOverride Function Occurs(day As DateTime, start As DateTime) As Boolean
    End Class

    <Serializable>
    Public Class DailyRecurrencePattern
        Inherits RecurrencePattern

        Public Sub New(interval As Integer)
            MyBase.New(interval)
        End Sub

        Friend Overrides Function Occurs(day As DateTime, start As DateTime) As Boolean
            Return (day - start).Days Mod Interval = 0
        End Function
    End Class

    ''' <summary>On the given days of every Interval-th week, weeks counted from the series start.</summary>
    <Serializable>
    Public Class WeeklyRecurrencePattern
        Inherits RecurrencePattern
        Friend ReadOnly DaysOfWeek As List(Of DayOfWeek)

        Public Sub New(interval As Integer, daysOfWeek As IList(Of DayOfWeek))
            MyBase.New(interval)
            Me.DaysOfWeek = New List(Of DayOfWeek)(daysOfWeek)
        End Sub

        ''' <summary>
        ''' Weeks here are blocks of seven days from the series start, not calendar weeks as
        ''' Exchange counts them. For example, a series starting on a Wednesday, every 2 weeks on
        ''' Monday and Wednesday, meets a Monday 5 days later: 5 \ 7 = 0, so it occurs here, while
        ''' Exchange puts that Monday in the next calendar week and skips it.
        ''' </summary>
        Friend Overrides Function Occurs(day As DateTime, start As DateTime) As Boolean
            Return DaysOfWeek.Contains(CType(day.DayOfWeek, DayOfWeek)) AndAlso ((day - start).Days \ 7) Mod Interval = 0
        End Function
    End Class

    <Serializable>
    Public MustInherit Class RecurrenceRange
        Friend ReadOnly StartDate As DateTime

        Protected Sub New(startDate As DateTime)
            Me.StartDate = startDate
        End Sub
    End Class

    ''' <summary>From the start date to the end date, both included.</summary>
    <Serializable>
    Public Class EndDateRecurrenceRange
        Inherits RecurrenceRange
        Public ReadOnly EndDate As DateTime

        Public Sub New(startDate As DateTime, endDate As DateTime)
            MyBase.New(startDate)
            Me.EndDate = endDate
        End Sub
    End Class

#End Region

#Region "Restrictions and views"

    Public MustInherit Class Restriction
        Friend MustOverride Function Matches(bag As Func(Of PropertyPath, Object)) As Boolean

        Friend Shared Function CompareValues(actual As Object, expected As Object) As Integer
            If actual Is Nothing Then Return If(expected Is Nothing, 0, -1)
            If TypeOf actual Is DateTime AndAlso TypeOf expected Is DateTime Then
                ' Stored times come back as local time; a UTC bound is compared in local time too.
                Dim bound As DateTime = CType(expected, DateTime)
                If bound.Kind = DateTimeKind.Utc Then bound = bound.ToLocalTime()
                ' DateTime.Compare looks only at ticks and ignores Kind, so a local or unspecified
                ' bound is used as given, while Exchange compares the actual instants.
                Return DateTime.Compare(CType(actual, DateTime), bound)
            End If
            Return String.Compare(Convert.ToString(actual, CultureInfo.InvariantCulture), Convert.ToString(expected, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Public Class IsEqualTo
        Inherits Restriction
        Private ReadOnly _path As PropertyPath
        Private ReadOnly _value As Object

        Public Sub New(propertyPath As PropertyPath, value As String)
            _path = propertyPath
            _value = value
        End Sub

        Public Sub New(propertyPath As PropertyPath, value As Boolean)
            _path = propertyPath
            _value = value
        End Sub

        Public Sub New(propertyPath As PropertyPath, value As FolderClass)
            _path = propertyPath
            _value = Folder.FolderClassText(value)
        End Sub

        Friend Overrides Function Matches(bag As Func(Of PropertyPath, Object)) As Boolean
            Dim actual As Object = bag(_path)
            If actual Is Nothing Then Return False
            If TypeOf _value Is Boolean Then Return CBool(actual) = CBool(_value)
            Return String.Equals(Convert.ToString(actual, CultureInfo.InvariantCulture), CStr(_value), StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Public Class IsGreaterThanOrEqualTo
        Inherits Restriction
        Private ReadOnly _path As PropertyPath
        Private ReadOnly _value As DateTime

        Public Sub New(propertyPath As PropertyPath, value As DateTime)
            _path = propertyPath
            _value = value
        End Sub

        Friend Overrides Function Matches(bag As Func(Of PropertyPath, Object)) As Boolean
            Dim actual As Object = bag(_path)
            If actual Is Nothing Then Return False
            Return CompareValues(actual, _value) >= 0
        End Function
    End Class

    Public Class IsLessThanOrEqualTo
        Inherits Restriction
        Private ReadOnly _path As PropertyPath
        Private ReadOnly _value As DateTime

        Public Sub New(propertyPath As PropertyPath, value As DateTime)
            _path = propertyPath
            _value = value
        End Sub

        Friend Overrides Function Matches(bag As Func(Of PropertyPath, Object)) As Boolean
            Dim actual As Object = bag(_path)
            If actual Is Nothing Then Return False
            Return CompareValues(actual, _value) <= 0
        End Function
    End Class

    Public Class Contains
        Inherits Restriction
        Private ReadOnly _path As PropertyPath
        Private ReadOnly _value As String
        Private ReadOnly _mode As ContainmentMode
        Private ReadOnly _comparison As ContainmentComparison

        Public Sub New(propertyPath As PropertyPath, value As String, mode As ContainmentMode, comparison As ContainmentComparison)
            _path = propertyPath
            _value = If(value, "")
            _mode = mode
            _comparison = comparison
        End Sub

        Friend Overrides Function Matches(bag As Func(Of PropertyPath, Object)) As Boolean
            Dim actual As String = Convert.ToString(bag(_path), CultureInfo.InvariantCulture)
            If actual Is Nothing Then Return False
            Dim cmp As StringComparison = If(_comparison = ContainmentComparison.IgnoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
            Select Case _mode
                Case ContainmentMode.Prefixed
                    Return actual.StartsWith(_value, cmp)
                Case ContainmentMode.Substring
                    Return actual.IndexOf(_value, cmp) >= 0
                Case Else
                    Return String.Equals(actual, _value, cmp)
            End Select
        End Function
    End Class

    Public Class [And]
        Inherits Restriction
        Private ReadOnly _parts As New List(Of Restriction)

        Public Sub New(ParamArray restrictions As Restriction())
            _parts.AddRange(restrictions)
        End Sub

        Public Sub New(restrictions As List(Of Restriction))
            _parts.AddRange(restrictions)
        End Sub

        Friend Overrides Function Matches(bag As Func(Of PropertyPath, Object)) As Boolean
            For Each r In _parts
                If r IsNot Nothing AndAlso Not r.Matches(bag) Then Return False
            Next
            Return True
        End Function
    End Class

    Public Class IndexedPageView
        Friend ReadOnly Offset As Integer
        Friend ReadOnly BasePoint As IndexBasePoint
        Friend ReadOnly MaxEntries As Integer

        Public Sub New(offset As Integer, basePoint As IndexBasePoint, maxEntriesReturned As Integer)
            Me.Offset = offset
            Me.BasePoint = basePoint
            Me.MaxEntries = maxEntriesReturned
        End Sub
    End Class

    ''' <summary>Items overlapping the window, recurring series expanded into occurrences.</summary>
    Public Class CalendarView
        Friend ReadOnly StartDate As DateTime
        Friend ReadOnly EndDate As DateTime

        Public Sub New(startDate As DateTime, endDate As DateTime)
            Me.StartDate = startDate
            Me.EndDate = endDate
        End Sub
    End Class

    Public Class FreeBusyViewOptions
        Friend ReadOnly StartTime As DateTime
        Friend ReadOnly EndTime As DateTime
        Friend ReadOnly ViewType As FreeBusyViewType

        Public Sub New(startTime As DateTime, endTime As DateTime, viewType As FreeBusyViewType)
            Me.StartTime = startTime
            Me.EndTime = endTime
            Me.ViewType = viewType
        End Sub
    End Class

#End Region

    Public Class ServiceRequestException
        Inherits Exception

        Public Property XmlMessage As String

        Public Sub New(message As String)
            MyBase.New(message)
            XmlMessage = message
        End Sub
    End Class

    ''' <summary>
    ''' These numbers are fixed defaults in this stub; the library fills this from the
    ''' ServerVersionInfo header that the Exchange server sends in each response.
    ''' </summary>
    Public Class ServerVersionInfo
        Public Property MajorVersion As Integer = 15
        Public Property MinorVersion As Integer = 1
        Public Property MajorBuildNumber As Integer = 2507
        Public Property MinorBuildNumber As Integer = 6
    End Class

End Namespace
