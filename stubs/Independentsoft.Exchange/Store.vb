' Stand-in for the commercial EWS client library and the Exchange server behind it, written from
' this project's callers. This file is the "server": a store of mailboxes kept in files.
'
' Store folder: environment variable GALNETIX_EXCHANGE_STORE if set, else appSetting
' ExchangeStoreFolder, else ~/App_Data/ExchangeStore of the web application (or of the current
' directory outside a web application). A relative path or one starting with ~/ is taken from the
' web application root (or the current directory).
'
' directory.xml (the address list, written by hand; the stand-in never adds users):
'   <directory>
'     <user>
'       <alias>anna</alias>                      sAMAccountName; logon name (also mail or DOMAIN\alias)
'       <mail>anna@galnetix.test</mail>          primary SMTP address = mailbox name
'       <password>Anna1!</password>              logon password (plain text, test data only)
'       <displayName>Anna Adler</displayName>
'       <givenName>Anna</givenName>  <surname>Adler</surname>
'       <company/> <department/> <phone/> <office/> <title/>   (all optional)
'       <delegates>                              users who are delegates OF THIS mailbox
'         <delegate>ben@galnetix.test</delegate> (owner side, as Exchange keeps it: GetDelegate
'       </delegates>                              on anna's mailbox lists ben)
'     </user>
'   </directory>
'
' mailboxes/<smtp address>.xml (one per mailbox, written by the stand-in; created with the
' standard folders on first use of a mailbox named in the directory):
'   <mailbox address="..">
'     <oof state="Disabled|Enabled|Scheduled" audience="None|Known|All" start=".." end="..">
'       <internal>..</internal><external>..</external></oof>
'     <rules><rule id="..">..</rule></rules>
'     <folders><folder id=".." parent=".." wellKnown="inbox" class="IPF.Note" hidden="false"
'        created="..">display name</folder></folders>
'     <items><item id=".." changeKey=".." folder=".." type="Appointment|Contact|Message|Task">
'        <p n="Subject">..</p> (fields) <x n="name">..</x> (extended properties, PublicStrings)
'        <c>..</c> (categories) </item></items>
'   </mailbox>
' Public folders live in publicfolders.xml in the same format. Dates are stored as UTC.
'
' Every operation takes one process-wide lock, reads the file it needs and writes it back through
' a temporary file that replaces the old one, so a site and a test process see each other's writes.
Imports System.IO
Imports System.Globalization
Imports System.Text

Namespace Independentsoft.Exchange

    ''' <summary>
    ''' A file-backed mail store that plays the part of the Exchange server. LoadMailbox resolves an
    ''' address through the directory with FindUserByMail, reads that mailbox's file into a
    ''' MailboxRecord, adds any missing standard folders and saves at once if anything was added.
    ''' Callers then change the record's folders, items, rules or out-of-office fields and hand it
    ''' back to SaveMailbox, which rebuilds the whole file. Each folder and item id carries its
    ''' mailbox address in hex, so AddressFromId can find the mailbox an id belongs to without a
    ''' lookup table.
    ''' </summary>
    Friend Class DirectoryUser
        Public Alias_ As String = ""
        Public Mail As String = ""
        Public Password As String = ""
        Public DisplayName As String = ""
        Public GivenName As String = ""
        Public Surname As String = ""
        Public Company As String = ""
        Public Department As String = ""
        Public Phone As String = ""
        Public Office As String = ""
        Public Title As String = ""
        Public Delegates As New List(Of String)
    End Class

    Friend Class FolderRecord
        Public Id As String
        Public ParentId As String
        Public WellKnown As String = ""
        Public DisplayName As String = ""
        Public FolderClass As String = ""
        Public IsHidden As Boolean
        Public CreationTime As DateTime
    End Class

    Friend Class ItemRecord
        Public Id As String
        Public ChangeKey As String
        Public FolderId As String
        Public Type As String = "Message"
        Public Props As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public Ext As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Public Categories As New List(Of String)

        Public Function GetProp(name As String) As String
            Dim v As String = Nothing
            If Props.TryGetValue(name, v) Then Return v
            Return Nothing
        End Function

        Public Sub SetProp(name As String, value As String)
            If value Is Nothing Then
                Props.Remove(name)
            Else
                Props(name) = value
            End If
        End Sub

        Public ReadOnly Property HasRecurrence As Boolean
            Get
                Return GetProp("Recurrence") = "true"
            End Get
        End Property
    End Class

    Friend Class MailboxRecord
        Public Address As String
        Public FilePath As String
        Public OofState As String = "Disabled"
        Public OofAudience As String = "All"
        Public OofStart As String
        Public OofEnd As String
        Public OofInternal As String = ""
        Public OofExternal As String = ""
        Public Rules As New List(Of XElement)
        Public Folders As New List(Of FolderRecord)
        Public Items As New List(Of ItemRecord)

        Public Function FindFolder(id As String) As FolderRecord
            For Each f In Folders
                If String.Equals(f.Id, id, StringComparison.Ordinal) Then Return f
            Next
            Return Nothing
        End Function

        Public Function FindWellKnown(name As String) As FolderRecord
            For Each f In Folders
                If String.Equals(f.WellKnown, name, StringComparison.OrdinalIgnoreCase) Then Return f
            Next
            Return Nothing
        End Function

        Public Function FindItem(id As String) As ItemRecord
            For Each i In Items
                If String.Equals(i.Id, id, StringComparison.Ordinal) Then Return i
            Next
            Return Nothing
        End Function
    End Class

    Friend NotInheritable Class ExchangeStore

        Friend Shared ReadOnly Gate As New Object
        Friend Const PublicFoldersKey As String = "publicfolders"

        Private Sub New()
        End Sub

        Friend Shared Function StoreFolder() As String
            Dim folder As String = Environment.GetEnvironmentVariable("GALNETIX_EXCHANGE_STORE")
            If String.IsNullOrEmpty(folder) Then
                Try
                    folder = System.Configuration.ConfigurationManager.AppSettings("ExchangeStoreFolder")
                Catch ex As Exception
                    folder = Nothing
                End Try
            End If
            If String.IsNullOrEmpty(folder) Then folder = "~/App_Data/ExchangeStore"
            If folder.StartsWith("~") OrElse Not Path.IsPathRooted(folder) Then
                Dim mapped As String = Nothing
                If folder.StartsWith("~") Then
                    Try
                        mapped = System.Web.Hosting.HostingEnvironment.MapPath(folder)
                    Catch ex As Exception
                        mapped = Nothing
                    End Try
                End If
                If String.IsNullOrEmpty(mapped) Then
                    Dim baseDir As String = System.Web.Hosting.HostingEnvironment.ApplicationPhysicalPath
                    If String.IsNullOrEmpty(baseDir) Then baseDir = Directory.GetCurrentDirectory()
                    mapped = Path.Combine(baseDir, folder.TrimStart("~"c).TrimStart("/"c, "\"c).Replace("/"c, Path.DirectorySeparatorChar))
                End If
                folder = mapped
            End If
            Return folder
        End Function

        ''' <summary>
        ''' A lock file (created exclusively) that keeps other processes out while one operation reads
        ''' and writes; a lock older than 15 seconds is taken as left over and removed.
        ''' </summary>
        Friend Shared Function FileLock() As IDisposable
            Dim folder As String = StoreFolder()
            If Not Directory.Exists(folder) Then Return Nothing
            Dim lockPath As String = Path.Combine(folder, "store.lock")
            Dim until As DateTime = DateTime.UtcNow.AddSeconds(20)
            Do
                Try
                    Return New FileStream(lockPath, FileMode.CreateNew, FileAccess.Write, FileShare.None, 1, FileOptions.DeleteOnClose)
                Catch ex As IOException
                    Try
                        If IO.File.Exists(lockPath) AndAlso IO.File.GetLastWriteTimeUtc(lockPath) < DateTime.UtcNow.AddSeconds(-15) Then IO.File.Delete(lockPath)
                    Catch ex2 As Exception
                    End Try
                    If DateTime.UtcNow > until Then Throw New TimeoutException("The Exchange store is locked: " & lockPath)
                    Threading.Thread.Sleep(10)
                End Try
            Loop
        End Function

#Region "Directory"

        Friend Shared Function LoadDirectory() As List(Of DirectoryUser)
            Dim list As New List(Of DirectoryUser)
            Dim file As String = Path.Combine(StoreFolder(), "directory.xml")
            If Not IO.File.Exists(file) Then Return list
            Dim doc As XDocument = XDocument.Load(file)
            For Each u As XElement In doc.Root.Elements("user")
                Dim d As New DirectoryUser With {
                    .Alias_ = Text(u, "alias"),
                    .Mail = Text(u, "mail"),
                    .Password = Text(u, "password"),
                    .DisplayName = Text(u, "displayName"),
                    .GivenName = Text(u, "givenName"),
                    .Surname = Text(u, "surname"),
                    .Company = Text(u, "company"),
                    .Department = Text(u, "department"),
                    .Phone = Text(u, "phone"),
                    .Office = Text(u, "office"),
                    .Title = Text(u, "title")
                }
                Dim dl As XElement = u.Element("delegates")
                If dl IsNot Nothing Then
                    For Each x As XElement In dl.Elements("delegate")
                        If Not String.IsNullOrEmpty(x.Value.Trim()) Then d.Delegates.Add(x.Value.Trim())
                    Next
                End If
                If String.IsNullOrEmpty(d.DisplayName) Then d.DisplayName = d.Mail
                If Not String.IsNullOrEmpty(d.Mail) Then list.Add(d)
            Next
            Return list
        End Function

        Private Shared Function Text(e As XElement, name As String) As String
            Dim x As XElement = e.Element(name)
            If x Is Nothing Then Return ""
            Return x.Value.Trim()
        End Function

        Friend Shared Function FindUserByMail(users As List(Of DirectoryUser), mail As String) As DirectoryUser
            If String.IsNullOrEmpty(mail) Then Return Nothing
            For Each u In users
                If String.Equals(u.Mail, mail.Trim(), StringComparison.OrdinalIgnoreCase) Then Return u
            Next
            Return Nothing
        End Function

        ''' <summary>Logon name: alias, mail, DOMAIN\alias or alias@domain.</summary>
        Friend Shared Function FindUserByLogon(users As List(Of DirectoryUser), logon As String) As DirectoryUser
            If String.IsNullOrEmpty(logon) Then Return Nothing
            Dim name As String = logon.Trim()
            Dim byMail As DirectoryUser = FindUserByMail(users, name)
            If byMail IsNot Nothing Then Return byMail
            If name.Contains("\") Then name = name.Substring(name.LastIndexOf("\"c) + 1)
            For Each u In users
                If String.Equals(u.Alias_, name, StringComparison.OrdinalIgnoreCase) Then Return u
            Next
            If name.Contains("@") Then
                Dim local As String = name.Substring(0, name.IndexOf("@"c))
                For Each u In users
                    If String.Equals(u.Alias_, local, StringComparison.OrdinalIgnoreCase) Then Return u
                Next
            End If
            Return Nothing
        End Function

#End Region

#Region "Ids"

        Friend Shared Function NewId(address As String) As String
            Return "AAMk" & Hex(address.ToLowerInvariant()) & "." & Guid.NewGuid().ToString("N")
        End Function

        Friend Shared Function NewChangeKey() As String
            Return "CQ" & Guid.NewGuid().ToString("N").Substring(0, 20)
        End Function

        Friend Shared Function AddressFromId(id As String) As String
            If String.IsNullOrEmpty(id) OrElse Not id.StartsWith("AAMk") Then Return Nothing
            Dim dot As Integer = id.IndexOf("."c)
            If dot < 5 Then Return Nothing
            Try
                Return Unhex(id.Substring(4, dot - 4))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Private Shared Function Hex(s As String) As String
            Dim sb As New StringBuilder
            For Each b As Byte In Encoding.UTF8.GetBytes(s)
                sb.Append(b.ToString("x2"))
            Next
            Return sb.ToString()
        End Function

        Private Shared Function Unhex(s As String) As String
            Dim bytes(s.Length \ 2 - 1) As Byte
            For i As Integer = 0 To bytes.Length - 1
                bytes(i) = Convert.ToByte(s.Substring(i * 2, 2), 16)
            Next
            Return Encoding.UTF8.GetString(bytes)
        End Function

#End Region

#Region "Values"

        Friend Shared Function DateToText(d As DateTime) As String
            If d.Kind = DateTimeKind.Utc Then
                Return d.ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ", CultureInfo.InvariantCulture)
            End If
            Return DateTime.SpecifyKind(d, DateTimeKind.Local).ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ss.fffffffZ", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Stored UTC text back to local time (as a client shows server times).</summary>
        Friend Shared Function TextToDate(s As String) As DateTime
            If String.IsNullOrEmpty(s) Then Return DateTime.MinValue
            Dim d As DateTime = DateTime.Parse(s, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal)
            Return d.ToLocalTime()
        End Function

        Friend Shared Function TextToUtcDate(s As String) As DateTime
            If String.IsNullOrEmpty(s) Then Return DateTime.MinValue
            Return DateTime.Parse(s, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal)
        End Function

#End Region

#Region "Mailbox files"

        Friend Shared Function MailboxFile(address As String) As String
            Dim safe As New StringBuilder
            For Each ch As Char In address.ToLowerInvariant()
                If Char.IsLetterOrDigit(ch) OrElse ch = "@"c OrElse ch = "."c OrElse ch = "-"c OrElse ch = "_"c Then
                    safe.Append(ch)
                Else
                    safe.Append("_"c)
                End If
            Next
            If address = PublicFoldersKey Then Return Path.Combine(StoreFolder(), "publicfolders.xml")
            Return Path.Combine(StoreFolder(), "mailboxes", safe.ToString() & ".xml")
        End Function

        ''' <summary>
        ''' Reads the mailbox of a directory user (or the public folders). A mailbox not in the
        ''' directory does not exist.
        ''' </summary>
        Friend Shared Function LoadMailbox(address As String) As MailboxRecord
            Dim key As String = address
            If key <> PublicFoldersKey Then
                Dim u As DirectoryUser = FindUserByMail(LoadDirectory(), address)
                If u Is Nothing Then
                    Throw New ServiceRequestException("The SMTP address has no mailbox associated with it. (" & address & ")")
                End If
                key = u.Mail
            End If
            Dim file As String = MailboxFile(key)
            Dim mb As New MailboxRecord With {.Address = key, .FilePath = file}
            Dim exists As Boolean = IO.File.Exists(file)
            If exists Then
                ReadMailbox(mb, XDocument.Load(file, LoadOptions.PreserveWhitespace).Root)
            End If
            Dim count As Integer = mb.Folders.Count
            EnsureStandardFolders(mb)
            ' A new mailbox is written at once, so its folder ids stay the same from now on.
            If Not exists OrElse mb.Folders.Count <> count Then SaveMailbox(mb)
            Return mb
        End Function

        Private Shared Sub EnsureStandardFolders(mb As MailboxRecord)
            If mb.Address = PublicFoldersKey Then
                If mb.FindWellKnown("publicfoldersroot") Is Nothing Then
                    AddFolder(mb, Nothing, "publicfoldersroot", "Public Folders", "")
                End If
                Return
            End If
            ' A new mailbox gets only the root, the message root, Inbox, Calendar, Contacts and
            ' Tasks. A real Exchange mailbox also has well-known folders such as Sent Items,
            ' Drafts, Deleted Items and Outbox, so FindWellKnown returns Nothing for those names
            ' here unless something else has added them.
            Dim root As FolderRecord = mb.FindWellKnown("root")
            If root Is Nothing Then root = AddFolder(mb, Nothing, "root", "", "")
            Dim msg As FolderRecord = mb.FindWellKnown("msgfolderroot")
            If msg Is Nothing Then msg = AddFolder(mb, root.Id, "msgfolderroot", "Top of Information Store", "IPF.Note")
            If mb.FindWellKnown("inbox") Is Nothing Then AddFolder(mb, msg.Id, "inbox", "Inbox", "IPF.Note")
            If mb.FindWellKnown("calendar") Is Nothing Then AddFolder(mb, msg.Id, "calendar", "Calendar", "IPF.Appointment")
            If mb.FindWellKnown("contacts") Is Nothing Then AddFolder(mb, msg.Id, "contacts", "Contacts", "IPF.Contact")
            If mb.FindWellKnown("tasks") Is Nothing Then AddFolder(mb, msg.Id, "tasks", "Tasks", "IPF.Task")
        End Sub

        Friend Shared Function AddFolder(mb As MailboxRecord, parentId As String, wellKnown As String, name As String, cls As String) As FolderRecord
            Dim f As New FolderRecord With {
                .Id = NewId(mb.Address),
                .ParentId = parentId,
                .WellKnown = wellKnown,
                .DisplayName = name,
                .FolderClass = cls,
                .CreationTime = DateTime.UtcNow
            }
            mb.Folders.Add(f)
            Return f
        End Function

        Private Shared Sub ReadMailbox(mb As MailboxRecord, root As XElement)
            Dim oof As XElement = root.Element("oof")
            If oof IsNot Nothing Then
                mb.OofState = Attr(oof, "state", "Disabled")
                mb.OofAudience = Attr(oof, "audience", "All")
                mb.OofStart = Attr(oof, "start", Nothing)
                mb.OofEnd = Attr(oof, "end", Nothing)
                mb.OofInternal = If(oof.Element("internal") Is Nothing, "", oof.Element("internal").Value)
                mb.OofExternal = If(oof.Element("external") Is Nothing, "", oof.Element("external").Value)
            End If
            If root.Element("rules") IsNot Nothing Then
                For Each r As XElement In root.Element("rules").Elements("rule")
                    r.DescendantNodes().OfType(Of XText)().Where(Function(t) String.IsNullOrWhiteSpace(t.Value) AndAlso t.Parent.HasElements).ToList().ForEach(Sub(t) t.Remove())
                    mb.Rules.Add(New XElement(r))
                Next
            End If
            If root.Element("folders") IsNot Nothing Then
                For Each f As XElement In root.Element("folders").Elements("folder")
                    mb.Folders.Add(New FolderRecord With {
                        .Id = Attr(f, "id", ""),
                        .ParentId = Attr(f, "parent", Nothing),
                        .WellKnown = Attr(f, "wellKnown", ""),
                        .FolderClass = Attr(f, "class", ""),
                        .IsHidden = Attr(f, "hidden", "false") = "true",
                        .CreationTime = TextToUtcDate(Attr(f, "created", Nothing)),
                        .DisplayName = f.Value
                    })
                Next
            End If
            If root.Element("items") IsNot Nothing Then
                For Each i As XElement In root.Element("items").Elements("item")
                    Dim rec As New ItemRecord With {
                        .Id = Attr(i, "id", ""),
                        .ChangeKey = Attr(i, "changeKey", ""),
                        .FolderId = Attr(i, "folder", ""),
                        .Type = Attr(i, "type", "Message")
                    }
                    For Each p As XElement In i.Elements("p")
                        rec.Props(Attr(p, "n", "")) = p.Value
                    Next
                    For Each x As XElement In i.Elements("x")
                        rec.Ext(Attr(x, "n", "")) = x.Value
                    Next
                    For Each c As XElement In i.Elements("c")
                        rec.Categories.Add(c.Value)
                    Next
                    mb.Items.Add(rec)
                Next
            End If
        End Sub

        Private Shared Function Attr(e As XElement, name As String, def As String) As String
            Dim a As XAttribute = e.Attribute(name)
            If a Is Nothing Then Return def
            Return a.Value
        End Function

        Friend Shared Sub SaveMailbox(mb As MailboxRecord)
            Dim root As New XElement("mailbox", New XAttribute("address", mb.Address))
            Dim oof As New XElement("oof",
                New XAttribute("state", mb.OofState),
                New XAttribute("audience", mb.OofAudience))
            If mb.OofStart IsNot Nothing Then oof.Add(New XAttribute("start", mb.OofStart))
            If mb.OofEnd IsNot Nothing Then oof.Add(New XAttribute("end", mb.OofEnd))
            oof.Add(New XElement("internal", XmlSafe(mb.OofInternal)))
            oof.Add(New XElement("external", XmlSafe(mb.OofExternal)))
            root.Add(oof)
            root.Add(New XElement("rules", mb.Rules))
            Dim folders As New XElement("folders")
            For Each f In mb.Folders
                Dim fe As New XElement("folder",
                    New XAttribute("id", f.Id),
                    New XAttribute("wellKnown", If(f.WellKnown, "")),
                    New XAttribute("class", If(f.FolderClass, "")),
                    New XAttribute("hidden", If(f.IsHidden, "true", "false")),
                    New XAttribute("created", DateToText(DateTime.SpecifyKind(f.CreationTime, DateTimeKind.Utc))),
                    XmlSafe(f.DisplayName))
                If f.ParentId IsNot Nothing Then fe.Add(New XAttribute("parent", f.ParentId))
                folders.Add(fe)
            Next
            root.Add(folders)
            Dim items As New XElement("items")
            For Each i In mb.Items
                Dim ie As New XElement("item",
                    New XAttribute("id", i.Id),
                    New XAttribute("changeKey", If(i.ChangeKey, "")),
                    New XAttribute("folder", If(i.FolderId, "")),
                    New XAttribute("type", i.Type))
                For Each kv In i.Props
                    ie.Add(New XElement("p", New XAttribute("n", kv.Key), XmlSafe(kv.Value)))
                Next
                For Each kv In i.Ext
                    ie.Add(New XElement("x", New XAttribute("n", XmlSafe(kv.Key)), XmlSafe(kv.Value)))
                Next
                For Each c In i.Categories
                    ie.Add(New XElement("c", XmlSafe(c)))
                Next
                items.Add(ie)
            Next
            root.Add(items)

            Directory.CreateDirectory(Path.GetDirectoryName(mb.FilePath))
            Dim tmp As String = mb.FilePath & "." & Guid.NewGuid().ToString("N") & ".tmp"
            Dim doc As New XDocument(root)
            ' Line ends in values are kept as they are (entitized CR).
            Dim settings As New Xml.XmlWriterSettings With {.Indent = True, .NewLineHandling = Xml.NewLineHandling.Entitize, .Encoding = New UTF8Encoding(False)}
            Using w As Xml.XmlWriter = Xml.XmlWriter.Create(tmp, settings)
                doc.Save(w)
            End Using
            If IO.File.Exists(mb.FilePath) Then
                IO.File.Replace(tmp, mb.FilePath, Nothing)
            Else
                IO.File.Move(tmp, mb.FilePath)
            End If
        End Sub

#End Region

        ''' <summary>Drops characters XML 1.0 cannot hold.</summary>
        Friend Shared Function XmlSafe(s As String) As String
            If s Is Nothing Then Return ""
            Dim sb As New StringBuilder(s.Length)
            For Each ch As Char In s
                If ch = ChrW(9) OrElse ch = ChrW(10) OrElse ch = ChrW(13) OrElse (ch >= ChrW(32) AndAlso ch <= ChrW(&HFFFD)) Then sb.Append(ch)
            Next
            Return sb.ToString()
        End Function

#Region "Html to text"

        ''' <summary>Reduces an HTML body to plain text, as the server does for BodyPlainText.</summary>
        Friend Shared Function HtmlToText(html As String) As String
            If html Is Nothing Then Return Nothing
            Dim s As String = html
            s = System.Text.RegularExpressions.Regex.Replace(s, "<(script|style|head)[^>]*>.*?</\1\s*>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)
            s = System.Text.RegularExpressions.Regex.Replace(s, "<br\s*/?>", vbCrLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            s = System.Text.RegularExpressions.Regex.Replace(s, "</(p|div|tr|li|h[1-6])\s*>", vbCrLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            s = System.Text.RegularExpressions.Regex.Replace(s, "<[^>]*>", "")
            s = System.Net.WebUtility.HtmlDecode(s)
            Return s.Trim()
        End Function

#End Region

    End Class

End Namespace
