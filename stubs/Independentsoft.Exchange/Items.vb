' Stand-in for the commercial EWS client library and the Exchange server behind it, written from
' this project's callers: items and folders, and their mapping to the store's records.
Imports System.Globalization

Namespace Independentsoft.Exchange

    <Serializable>
    Public Class Item
        Public Property ItemId As ItemId
        Public Property Subject As String
        Public Property Body As Body
        Public Property DisplayName As String
        Public Property LastModifiedTime As DateTime
        Public Property HasAttachments As Boolean
        Public Property Categories As IList(Of String) = New List(Of String)
        Public Property ExtendedProperties As New ExtendedPropertyList

        ''' <summary>The body as plain text (an HTML body reduced to text by the server).</summary>
        Public ReadOnly Property BodyPlainText As String
            Get
                Return _bodyPlainText
            End Get
        End Property
        Private _bodyPlainText As String

        Public Sub New()
        End Sub

        Public Overrides Function ToString() As String
            Return Subject
        End Function

        Friend Overridable ReadOnly Property TypeName As String
            Get
                Return "Message"
            End Get
        End Property

        Friend Shared Function PlainTextOf(rec As ItemRecord) As String
            Dim text As String = rec.GetProp("Body")
            If text Is Nothing Then Return Nothing
            ' Line ends come back as LF, as the callers expect of the server's plain text.
            If rec.GetProp("BodyType") = "HTML" Then text = ExchangeStore.HtmlToText(text)
            Return text.Replace(vbCrLf, vbLf)
        End Function

        ''' <summary>Writes the fields set on this object into the record.</summary>
        Friend Overridable Sub WriteTo(rec As ItemRecord)
            rec.SetProp("Subject", Subject)
            If Body IsNot Nothing Then
                rec.SetProp("Body", If(Body.Text, ""))
                rec.SetProp("BodyType", If(Body.Type = BodyType.HTML, "HTML", "Text"))
            End If
            If DisplayName IsNot Nothing Then rec.SetProp("DisplayName", DisplayName)
            If Categories IsNot Nothing Then
                rec.Categories.Clear()
                rec.Categories.AddRange(Categories)
            End If
            If ExtendedProperties IsNot Nothing Then
                For Each p In ExtendedProperties
                    If p IsNot Nothing AndAlso p.PropertyPath IsNot Nothing Then rec.Ext(p.PropertyPath.Name) = If(p.Value, "")
                Next
            End If
        End Sub

        Friend Overridable Sub ReadFrom(rec As ItemRecord)
            ItemId = New ItemId(rec.Id, rec.ChangeKey)
            Subject = rec.GetProp("Subject")
            Dim text As String = rec.GetProp("Body")
            If text IsNot Nothing Then
                Body = New Body(text, If(rec.GetProp("BodyType") = "HTML", BodyType.HTML, BodyType.Text))
            End If
            _bodyPlainText = PlainTextOf(rec)
            DisplayName = rec.GetProp("DisplayName")
            LastModifiedTime = ExchangeStore.TextToDate(rec.GetProp("LastModifiedTime"))
            HasAttachments = rec.GetProp("HasAttachments") = "true"
            Categories = New List(Of String)(rec.Categories)
            ExtendedProperties = New ExtendedPropertyList
            ' Every extended property comes back as a string in the PublicStrings set, keyed by
            ' its name only, whatever set and type it was written with. Exchange keeps each
            ' property's own property set, tag or name, and MAPI type.
            For Each kv In rec.Ext
                ExtendedProperties.Add(New ExtendedProperty(New PropertyName(kv.Key, StandardPropertySet.PublicStrings, MapiPropertyType.String), kv.Value))
            Next
        End Sub

        Friend Shared Function FromRecord(rec As ItemRecord) As Item
            Dim result As Item
            ' Only four item kinds are told apart here, and any other record type becomes a
            ' Message. The library returns its matching item class for other kinds, such as
            ' meeting requests.
            Select Case rec.Type
                Case "Appointment" : result = New Appointment
                Case "Contact" : result = New Contact
                Case "Task" : result = New Task
                Case Else : result = New Message
            End Select
            result.ReadFrom(rec)
            Return result
        End Function

        ''' <summary>The value of a property path on a record, typed for comparisons.</summary>
        Friend Shared Function ValueOf(rec As ItemRecord, path As PropertyPath) As Object
            If path Is Nothing Then Return Nothing
            If TypeOf path Is PropertyName Then
                Dim v As String = Nothing
                If rec.Ext.TryGetValue(path.Name, v) Then Return v
                Return Nothing
            End If
            Select Case path.Name
                Case "BodyPlainText"
                    Return PlainTextOf(rec)
                Case "StartTime", "EndTime", "ReceivedTime", "LastModifiedTime", "DueDate", "StartDate"
                    Dim s As String = rec.GetProp(path.Name)
                    If s Is Nothing Then Return Nothing
                    Return ExchangeStore.TextToDate(s)
                Case "IsRecurring"
                    Return rec.HasRecurrence
                Case "InstanceType"
                    Return If(rec.HasRecurrence, "Master", "Single")
                Case "IsAllDayEvent", "IsRead", "HasAttachments"
                    Return rec.GetProp(path.Name) = "true"
                Case Else
                    Return rec.GetProp(path.Name)
            End Select
        End Function

        ''' <summary>Sets one property (UpdateItem).</summary>
        Friend Shared Sub SetValue(rec As ItemRecord, prop As [Property])
            Dim path As PropertyPath = prop.PropertyPath
            If TypeOf prop Is ExtendedProperty AndAlso TypeOf path Is PropertyName Then
                rec.Ext(path.Name) = If(prop.Value, "")
                Return
            End If
            If TypeOf path Is PropertyName Then
                rec.Ext(path.Name) = If(prop.Value, "")
                Return
            End If
            Select Case path.Name
                Case "BodyPlainText"
                    rec.SetProp("Body", If(prop.Value, ""))
                    rec.SetProp("BodyType", "Text")
                Case "StartTimeZone", "EndTimeZone"
                    rec.SetProp(path.Name, prop.Value)
                    If prop.TimeZone IsNot Nothing Then rec.SetProp(path.Name & "Name", prop.TimeZone.Name)
                Case Else
                    rec.SetProp(path.Name, prop.Value)
            End Select
        End Sub

        Friend Shared Function BoolText(b As Boolean) As String
            Return If(b, "true", "false")
        End Function

        Friend Shared Function DateText(d As DateTime) As String
            If d = DateTime.MinValue Then Return Nothing
            Return ExchangeStore.DateToText(d)
        End Function
    End Class

    <Serializable>
    Public Class Appointment
        Inherits Item
        Public Property Comment As String
        Public Property StartTime As DateTime
        Public Property EndTime As DateTime
        Public Property StartTimeZone As TimeZoneDefinition
        Public Property EndTimeZone As TimeZoneDefinition
        Public Property IsAllDayEvent As Boolean
        Public Property IsPrivate As Boolean
        Public Property Location As String
        Public Property MeetingStatus As MeetingStatus
        Public Property Recurrence As Recurrence
        Public Property ReminderIsSet As Boolean = True
        Public Property ResponseStatus As ResponseStatus
        Public Property BusyStatus As BusyStatus = BusyStatus.Busy
        Public ReadOnly Property InstanceType As InstanceType
            Get
                Return _instanceType
            End Get
        End Property
        Friend _instanceType As InstanceType = InstanceType.Single

        Public Sub New()
        End Sub

        Friend Overrides ReadOnly Property TypeName As String
            Get
                Return "Appointment"
            End Get
        End Property

        Friend Overrides Sub WriteTo(rec As ItemRecord)
            MyBase.WriteTo(rec)
            rec.SetProp("Comment", Comment)
            rec.SetProp("StartTime", DateText(StartTime))
            rec.SetProp("EndTime", DateText(EndTime))
            If StartTimeZone IsNot Nothing Then
                rec.SetProp("StartTimeZone", StartTimeZone.Id)
                rec.SetProp("StartTimeZoneName", StartTimeZone.Name)
            End If
            If EndTimeZone IsNot Nothing Then
                rec.SetProp("EndTimeZone", EndTimeZone.Id)
                rec.SetProp("EndTimeZoneName", EndTimeZone.Name)
            End If
            rec.SetProp("IsAllDayEvent", BoolText(IsAllDayEvent))
            rec.SetProp("IsPrivate", BoolText(IsPrivate))
            rec.SetProp("Location", Location)
            rec.SetProp("MeetingStatus", MeetingStatus.ToString())
            If Recurrence IsNot Nothing Then Recurrence.WriteTo(rec)
            rec.SetProp("ReminderIsSet", BoolText(ReminderIsSet))
            rec.SetProp("ResponseStatus", ResponseStatus.ToString())
            rec.SetProp("BusyStatus", BusyStatus.ToString())
        End Sub

        Friend Overrides Sub ReadFrom(rec As ItemRecord)
            MyBase.ReadFrom(rec)
            Comment = rec.GetProp("Comment")
            StartTime = ExchangeStore.TextToDate(rec.GetProp("StartTime"))
            EndTime = ExchangeStore.TextToDate(rec.GetProp("EndTime"))
            If rec.GetProp("StartTimeZone") IsNot Nothing Then StartTimeZone = New TimeZoneDefinition(rec.GetProp("StartTimeZone"), rec.GetProp("StartTimeZoneName"))
            If rec.GetProp("EndTimeZone") IsNot Nothing Then EndTimeZone = New TimeZoneDefinition(rec.GetProp("EndTimeZone"), rec.GetProp("EndTimeZoneName"))
            IsAllDayEvent = rec.GetProp("IsAllDayEvent") = "true"
            IsPrivate = rec.GetProp("IsPrivate") = "true"
            Location = rec.GetProp("Location")
            MeetingStatus = ParseEnum(Of MeetingStatus)(rec.GetProp("MeetingStatus"))
            If rec.HasRecurrence Then
                Recurrence = Global.Independentsoft.Exchange.Recurrence.FromRecord(rec)
                _instanceType = InstanceType.Master
            End If
            ReminderIsSet = rec.GetProp("ReminderIsSet") <> "false"
            ResponseStatus = ParseEnum(Of ResponseStatus)(rec.GetProp("ResponseStatus"))
            BusyStatus = ParseEnum(Of BusyStatus)(rec.GetProp("BusyStatus"))
        End Sub

        Friend Shared Function ParseEnum(Of T As Structure)(s As String) As T
            Dim v As T
            If s IsNot Nothing AndAlso [Enum].TryParse(Of T)(s, v) Then Return v
            Return Nothing
        End Function

        ''' <summary>
        ''' Occurrence number index (from 1) of a recurring master record: the master's fields with
        ''' the occurrence's start and the master's duration.
        ''' </summary>
        Friend Shared Function Occurrence(master As ItemRecord, index As Integer) As Appointment
            Dim app As New Appointment
            app.ReadFrom(master)
            ' Occurrences are computed from the recurrence pattern alone and carry the master's
            ' fields. Modified or deleted occurrences, which Exchange keeps as exceptions of the
            ' series, are not reflected.
            Dim starts As List(Of DateTime) = If(master.HasRecurrence, app.Recurrence.Starts(app.StartTime), New List(Of DateTime))
            If index < 1 OrElse index > starts.Count Then
                ' A non-recurring master gives an empty list, so any index lands here, as does
                ' index 3 of a series with two starts. Exchange reports this case as the response
                ' error ErrorCalendarOccurrenceIndexIsOutOfRecurrenceRange.
                Throw New ServiceRequestException("Occurrence index is out of recurrence range.")
            End If
            app.EndTime = starts(index - 1) + (app.EndTime - app.StartTime)
            app.StartTime = starts(index - 1)
            app.Recurrence = Nothing
            app._instanceType = InstanceType.Occurrence
            ' The occurrence ID is the master's ID with ".o" and the index appended, for example
            ' "abc" and 2 give "abc.o2". It also reuses the master's change key, unlike the opaque
            ' occurrence IDs Exchange issues.
            app.ItemId = New ItemId(master.Id & ".o" & index.ToString(CultureInfo.InvariantCulture), master.ChangeKey)
            Return app
        End Function

        ''' <summary>All occurrences of a recurring master record.</summary>
        Friend Shared Function Occurrences(master As ItemRecord) As List(Of Appointment)
            Dim app As Appointment = CType(Item.FromRecord(master), Appointment)
            Return Enumerable.Range(1, app.Recurrence.Starts(app.StartTime).Count).Select(Function(i) Occurrence(master, i)).ToList()
        End Function
    End Class

    <Serializable>
    Public Class Contact
        Inherits Item
        Public Property AssistantName As String
        Public Property BusinessAddress As String
        Public Property BusinessPhone As String
        Public Property CompanyName As String
        Public Property Email1Address As String
        Public Property Email1DisplayAs As String
        Public Property Email1DisplayName As String
        Public Property Email1Type As String
        Public Property FileAsMapping As FileAsMapping
        Public Property GivenName As String
        Public Property Surname As String
        Public Property Department As String
        Public Property JobTitle As String
        Public Property OfficeLocation As String

        Public Sub New()
        End Sub

        Friend Overrides ReadOnly Property TypeName As String
            Get
                Return "Contact"
            End Get
        End Property

        Friend Overrides Sub WriteTo(rec As ItemRecord)
            MyBase.WriteTo(rec)
            rec.SetProp("AssistantName", AssistantName)
            rec.SetProp("BusinessAddress", BusinessAddress)
            rec.SetProp("BusinessPhone", BusinessPhone)
            rec.SetProp("CompanyName", CompanyName)
            rec.SetProp("Email1Address", Email1Address)
            rec.SetProp("Email1DisplayAs", Email1DisplayAs)
            rec.SetProp("Email1DisplayName", Email1DisplayName)
            rec.SetProp("Email1Type", Email1Type)
            rec.SetProp("FileAsMapping", FileAsMapping.ToString())
            rec.SetProp("GivenName", GivenName)
            rec.SetProp("Surname", Surname)
            rec.SetProp("Department", Department)
            rec.SetProp("JobTitle", JobTitle)
            rec.SetProp("OfficeLocation", OfficeLocation)
            If DisplayName Is Nothing Then
                Dim name As String = Trim(If(GivenName, "") & " " & If(Surname, ""))
                If name = "" Then name = If(Email1DisplayName, Email1Address)
                rec.SetProp("DisplayName", name)
            End If
        End Sub

        Friend Overrides Sub ReadFrom(rec As ItemRecord)
            MyBase.ReadFrom(rec)
            AssistantName = rec.GetProp("AssistantName")
            BusinessAddress = rec.GetProp("BusinessAddress")
            BusinessPhone = rec.GetProp("BusinessPhone")
            CompanyName = rec.GetProp("CompanyName")
            Email1Address = rec.GetProp("Email1Address")
            Email1DisplayAs = rec.GetProp("Email1DisplayAs")
            Email1DisplayName = rec.GetProp("Email1DisplayName")
            Email1Type = rec.GetProp("Email1Type")
            FileAsMapping = Appointment.ParseEnum(Of FileAsMapping)(rec.GetProp("FileAsMapping"))
            GivenName = rec.GetProp("GivenName")
            Surname = rec.GetProp("Surname")
            Department = rec.GetProp("Department")
            JobTitle = rec.GetProp("JobTitle")
            OfficeLocation = rec.GetProp("OfficeLocation")
        End Sub
    End Class

    <Serializable>
    Public Class Message
        Inherits Item
        Public Property From As Mailbox
        Public Property ToRecipients As IList(Of Mailbox) = New List(Of Mailbox)
        Public Property IsRead As Boolean
        Public Property ReceivedTime As DateTime

        ''' <summary>
        ''' Exchange returns the item's full MIME stream with all its headers and parts. This stub
        ''' builds only From, To and Subject lines, a blank line and the plain-text body, with no
        ''' attachments.
        ''' </summary>
        Public ReadOnly Property MimeContent As MimeContent
            Get
                Dim sb As New System.Text.StringBuilder
                If From IsNot Nothing Then sb.Append("From: ").Append(From.EmailAddress).Append(vbCrLf)
                For Each m In ToRecipients
                    sb.Append("To: ").Append(m.EmailAddress).Append(vbCrLf)
                Next
                sb.Append("Subject: ").Append(Subject).Append(vbCrLf).Append(vbCrLf)
                sb.Append(BodyPlainText)
                Return New MimeContent(sb.ToString())
            End Get
        End Property

        Public Sub New()
        End Sub

        Friend Overrides Sub WriteTo(rec As ItemRecord)
            MyBase.WriteTo(rec)
            If From IsNot Nothing Then rec.SetProp("From", From.EmailAddress)
            If ToRecipients IsNot Nothing Then rec.SetProp("ToRecipients", String.Join(";", ToRecipients.Select(Function(m) m.EmailAddress)))
            rec.SetProp("IsRead", BoolText(IsRead))
            If ReceivedTime = DateTime.MinValue Then ReceivedTime = DateTime.Now
            rec.SetProp("ReceivedTime", DateText(ReceivedTime))
        End Sub

        Friend Overrides Sub ReadFrom(rec As ItemRecord)
            MyBase.ReadFrom(rec)
            If rec.GetProp("From") IsNot Nothing Then From = New Mailbox(rec.GetProp("From")) With {.Name = rec.GetProp("From")}
            ToRecipients = New List(Of Mailbox)
            If Not String.IsNullOrEmpty(rec.GetProp("ToRecipients")) Then
                For Each a In rec.GetProp("ToRecipients").Split(";"c)
                    ToRecipients.Add(New Mailbox(a))
                Next
            End If
            IsRead = rec.GetProp("IsRead") = "true"
            ReceivedTime = ExchangeStore.TextToDate(rec.GetProp("ReceivedTime"))
        End Sub
    End Class

    <Serializable>
    Public Class Task
        Inherits Item
        Public Property DueDate As DateTime
        Public Property StartDate As DateTime
        Public Property Owner As String

        Public Sub New()
        End Sub

        Friend Overrides ReadOnly Property TypeName As String
            Get
                Return "Task"
            End Get
        End Property

        Friend Overrides Sub WriteTo(rec As ItemRecord)
            MyBase.WriteTo(rec)
            rec.SetProp("DueDate", DateText(DueDate))
            rec.SetProp("StartDate", DateText(StartDate))
            rec.SetProp("Owner", Owner)
        End Sub

        Friend Overrides Sub ReadFrom(rec As ItemRecord)
            MyBase.ReadFrom(rec)
            DueDate = ExchangeStore.TextToDate(rec.GetProp("DueDate"))
            StartDate = ExchangeStore.TextToDate(rec.GetProp("StartDate"))
            Owner = rec.GetProp("Owner")
        End Sub
    End Class

    Public Class MimeContent
        Public Property Text As String

        Public Sub New(text As String)
            Me.Text = text
        End Sub
    End Class

    Public Class MessageFile
        Private ReadOnly _content As String

        Friend Sub New(content As String)
            _content = content
        End Sub

        Public Sub Save(fileName As String, overwrite As Boolean)
            If Not overwrite AndAlso IO.File.Exists(fileName) Then Throw New IO.IOException("File exists: " & fileName)
            IO.File.WriteAllText(fileName, _content)
        End Sub
    End Class

    <Serializable>
    Public Class Folder
        Public Property FolderId As FolderId
        Public Property ParentId As FolderId
        Public Property DisplayName As String
        Public Property FolderClass As String
        Public Property IsHidden As Boolean
        Public Property CreationTime As DateTime
        Public Property HasSubFolders As Boolean
        Friend CreateClass As String

        Public Sub New()
        End Sub

        Public Sub New(displayName As String)
            Me.DisplayName = displayName
            CreateClass = "IPF.Note"
        End Sub

        Public Sub New(displayName As String, folderClass As Global.Independentsoft.Exchange.FolderClass)
            Me.DisplayName = displayName
            CreateClass = FolderClassText(folderClass)
        End Sub

        Public Overrides Function ToString() As String
            Return DisplayName
        End Function

        Friend Shared Function FolderClassText(c As Global.Independentsoft.Exchange.FolderClass) As String
            Select Case c
                Case Global.Independentsoft.Exchange.FolderClass.CalendarFolder : Return "IPF.Appointment"
                Case Global.Independentsoft.Exchange.FolderClass.ContactsFolder : Return "IPF.Contact"
                Case Global.Independentsoft.Exchange.FolderClass.TasksFolder : Return "IPF.Task"
                Case Else : Return "IPF.Note"
            End Select
        End Function

        Friend Shared Function FromRecord(mb As MailboxRecord, f As FolderRecord) As Folder
            Return New Folder With {
                .FolderId = New FolderId(f.Id),
                .ParentId = If(f.ParentId Is Nothing, Nothing, New FolderId(f.ParentId)),
                .DisplayName = f.DisplayName,
                .FolderClass = f.FolderClass,
                .IsHidden = f.IsHidden,
                .CreationTime = DateTime.SpecifyKind(f.CreationTime, DateTimeKind.Utc).ToLocalTime(),
                .HasSubFolders = mb.Folders.Any(Function(x) x.ParentId = f.Id)
            }
        End Function

        ''' <summary>
        ''' Only DisplayName, FolderClass and IsHidden can be read here; any other folder property
        ''' gives Nothing, so a restriction on it never matches. Exchange evaluates the other folder
        ''' properties as well.
        ''' </summary>
        Friend Shared Function ValueOf(f As FolderRecord, path As PropertyPath) As Object
            Select Case path.Name
                Case "DisplayName" : Return f.DisplayName
                Case "FolderClass" : Return f.FolderClass
                Case "IsHidden" : Return f.IsHidden
                Case Else : Return Nothing
            End Select
        End Function
    End Class

End Namespace
