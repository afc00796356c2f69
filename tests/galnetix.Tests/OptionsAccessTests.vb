Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' Admin jobs: the options (OofConfig.aspx) and the access table (OofUsers2.aspx),
''' signed in as admin; then the settings file and the users-table contact they rest on.
''' </summary>
<Collection("site")>
Public Class OptionsAccessTests

    ''' <summary>
    ''' The site fixture shared by every test class in the "site" collection; it supplies the site
    ''' root, the stub Exchange store folder, signed-in web sessions and direct service sessions.
    ''' </summary>
    Private ReadOnly _site As SiteFixture

    Public Sub New(site As SiteFixture)
        _site = site
    End Sub

    ''' <summary>
    ''' The settings file that Save on OofConfig.aspx writes; tests that change it snapshot its
    ''' bytes first and write them back in a Finally.
    ''' </summary>
    Private Function SettingsFile() As String
        Return Path.Combine(_site.Root, "src", "App_Data", "galveno-oof.xml")
    End Function

    ''' <summary>
    ''' ASP.NET posts a control's name with its naming containers joined by "$", so the field is
    ''' found by its "$" plus control ID suffix. Nothing comes back when no such field is posted;
    ''' the test on cbNoOwnAD relies on this for an unchecked checkbox too.
    ''' </summary>
    Private Shared Function Field(s As WebSession, id As String) As String
        Dim name As String = s.Fields.Keys.FirstOrDefault(Function(n) n.EndsWith("$" & id))
        Return If(name Is Nothing, Nothing, s.Fields(name))
    End Function

    ''' <summary>The cells of each row of the access table (decoded), in the order shown.</summary>
    Private Shared Function Rows(s As WebSession) As List(Of String())
        ' Each grid row is a tr whose id ends in "_Grid_r" and a number; Singleline lets the lazy
        ' match span lines up to the row's first closing tag. Only plain cells of the exact form
        ' <td>text</td> are taken, so cells holding markup such as buttons are not counted in the
        ' indices.
        Return Regex.Matches(s.Html, "<tr id=""[^""]*_Grid_r\d+""[^>]*>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match).
            Select(Function(r) Regex.Matches(r.Groups(1).Value, "<td>([^<]*)</td>").Cast(Of Match).Select(Function(c) WebUtility.HtmlDecode(c.Groups(1).Value)).ToArray()).ToList()
    End Function

    ''' <summary>
    ''' Index of the first row whose first plain cell equals the id, or -1 when none does; the index
    ''' doubles as the grid argument in "Edit$n" and "Delete$n", so it relies on Rows keeping the
    ''' order shown.
    ''' </summary>
    Private Shared Function RowOf(s As WebSession, id As String) As Integer
        Return Rows(s).FindIndex(Function(r) r.Length > 0 AndAlso r(0) = id)
    End Function

    ''' <summary>
    ''' A fresh sign-in each call, so the result reflects what the site decides at sign-in; the test
    ''' takes the service mailbox box on the options page as present only for an administrator.
    ''' </summary>
    Private Function IsAdmin(login As String) As Boolean
        Using s As WebSession = _site.SignIn(login)
            s.Get("OofConfig.aspx")
            ' Returning from inside the Using still disposes the session.
            Return Field(s, "tbEWSMail") IsNot Nothing
        End Using
    End Function

    ' The contact's name (Email1Address) and body of each contact in the service mailbox's store file.
    Private Shared Function Contacts(store As String) As List(Of KeyValuePair(Of String, String))
        ' The stub store keeps each mailbox as one XML file named after its address.
        Dim doc As XDocument = XDocument.Load(Path.Combine(store, "mailboxes", "oofservice@galnetix.test.xml"))
        ' Only items of type Contact count; a contact without an Email1Address or Body property
        ' gives Nothing for that half of the pair.
        Return doc.Root.Element("items").Elements("item").Where(Function(i) i.Attribute("type").Value = "Contact").
            Select(Function(i) New KeyValuePair(Of String, String)(
                i.Elements("p").Where(Function(p) p.Attribute("n").Value = "Email1Address").Select(Function(p) p.Value).FirstOrDefault(),
                i.Elements("p").Where(Function(p) p.Attribute("n").Value = "Body").Select(Function(p) p.Value).FirstOrDefault())).ToList()
    End Function

    ' Saved values show again in a new session: the help name from the settings contact, "No own AD"
    ' from the settings file (written as INI_NoActiveDirectory, read back into the box).
    <Fact>
    Public Sub OptionsLoadSaveAndShowAgainInANewSession()
        ' Snapshot of the settings file, written back in the Finally even when an assertion fails,
        ' so later tests see the original options.
        Dim original As Byte() = File.ReadAllBytes(SettingsFile())
        ' A unique help name, so the second session cannot pass on a value left by an earlier run.
        Dim name As String = "Help " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Try
            Using s As WebSession = _site.SignIn("admin")
                s.Get("OofConfig.aspx")
                Assert.Equal("oofservice@galnetix.test", Field(s, "tbEWSMail"))
                ' "on" is the posted value of a checked checkbox.
                Assert.Equal("on", Field(s, "cbNoOwnAD"))
                s.SetField("txtName", name)
                s.Check("cbNoOwnAD", False)
                ' Left empty on purpose; the second session expects the default 30 in its place.
                s.SetField("tbDaydifference", "")
                s.Click("bnSave")
                ' A successful save leaves the options page for default.aspx.
                Assert.EndsWith("/default.aspx", s.Url.AbsolutePath)
            End Using
            ' A new sign-in, so the values shown come from storage and not from the first
            ' session's page state.
            Using s As WebSession = _site.SignIn("admin")
                s.Get("OofConfig.aspx")
                Assert.Equal(name, Field(s, "txtName"))
                ' Unchecked, the box is not among the posted fields, so Field gives Nothing.
                Assert.Null(Field(s, "cbNoOwnAD"))
                Assert.Equal("30", Field(s, "tbDaydifference")) ' an empty box saves the default
                Assert.Equal("oofservice", Field(s, "tbUser")) ' the directory column shows without "No own AD"
            End Using
        Finally
            File.WriteAllBytes(SettingsFile(), original)
        End Try
    End Sub

    ' Save checks the service mailbox address first: empty or without "@" it shows the alert and
    ' neither the settings file nor the settings contact changes.
    <Theory>
    <InlineData("")>
    <InlineData("oofservice.galnetix.test")>
    Public Sub SaveWithoutValidServiceMailboxShowsTheAlertAndSavesNothing(mailbox As String)
        ' Raw bytes, compared byte for byte once the refused save is done.
        Dim before As Byte() = File.ReadAllBytes(SettingsFile())
        Dim name As String = "Help " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using s As WebSession = _site.SignIn("admin")
            s.Get("OofConfig.aspx")
            s.SetField("txtName", name)
            s.SetField("tbEWSMail", mailbox)
            s.Click("bnSave")
            ' A refused save stays on the options page.
            Assert.EndsWith("/OofConfig.aspx", s.Url.AbsolutePath)
            Assert.Contains("Invalid eMail Adress", s.Html)
        End Using
        Assert.Equal(before, File.ReadAllBytes(SettingsFile()))
        Using s As WebSession = _site.SignIn("admin")
            s.Get("OofConfig.aspx")
            ' The help name lives in the settings contact, so the old name still showing proves
            ' the contact was not written either.
            Assert.NotEqual(name, Field(s, "txtName"))
        End Using
    End Sub

    <Fact>
    Public Sub NavigationButtonsReachGroupsTemplatesUsersAndSubjects()
        Using s As WebSession = _site.SignIn("admin")
            ' Pairs of button ID and expected page; the page is reloaded on each pass because
            ' every click navigates away from it.
            For Each target As String() In {({"rbConfigGroups", "/OoFGroups.aspx"}), ({"rbConfigTemplates", "/OoFTemplates.aspx"}), ({"rbConfigUsers", "/OofUsers2.aspx"})}
                s.Get("OofConfig.aspx")
                s.Click(target(0))
                Assert.EndsWith(target(1), s.Url.AbsolutePath)
            Next
            s.Get("OofConfig.aspx")
            ' The subject list is opened with EN chosen in cbLng.
            s.SetField("cbLng", "EN")
            s.Click("bnSubjectList")
            Assert.EndsWith("/OofSubject.aspx", s.Url.AbsolutePath)
        End Using
    End Sub

    ' The public folder copies are made for the user the lookup finds for each absence's account.
    <Fact>
    Public Sub StartRecreatesThePublicFolderCopiesOfTheAbsences()
        ' Snapshot restored in the Finally below; the public folder file is not restored.
        Dim original As Byte() = File.ReadAllBytes(SettingsFile())
        ' Unique folder name and notes, so the lookups by value at the end find only this run's
        ' folder and item.
        Dim folder As String = "Absent " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim notes As String = "Trip " & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' Exchange side: the public folder an administrator made, and one absence (of the service
        ' account, whom no other test uses).
        Dim publicFile As String = Path.Combine(_site.Store, "publicfolders.xml")
        ' The public folder store of the stub; the new folder sits under the well-known public
        ' folders root.
        Dim pub As XDocument = XDocument.Load(publicFile)
        Dim rootId As String = pub.Root.Element("folders").Elements("folder").First(Function(f) f.Attribute("wellKnown").Value = "publicfoldersroot").Attribute("id").Value
        ' An id made unique by a new GUID, class IPF.Appointment, not hidden; the folder name is
        ' the element's only text.
        pub.Root.Element("folders").Add(New XElement("folder", New XAttribute("id", "AAMk7075626c6963666f6c64657273." & Guid.NewGuid().ToString("N")),
            New XAttribute("wellKnown", ""), New XAttribute("class", "IPF.Appointment"), New XAttribute("hidden", "false"),
            New XAttribute("created", "2026-01-01T00:00:00.0000000Z"), New XAttribute("parent", rootId), folder))
        pub.Save(publicFile)
        Try
            ' The absence is created through the service directly, from midnight two days ahead to
            ' midnight three days ahead, with the notes that later end the copy's subject.
            _site.UseSession(_site.Store).cWS.Service_Appointment_Create(New UserPropertiesInfo With {.eMail = "oofservice@galnetix.test", .SAMAccountName = "oofservice",
                .From = Today.AddDays(2), .[To] = Today.AddDays(3), .TFrom = "00:00", .TTo = "00:00", .Notes = notes, .OutOfOffice = True})
        Finally
            ' Paired with UseSession, so that session does not carry over into the site requests
            ' that follow.
            SiteFixture.EndSession()
        End Try

        Try
            Using s As WebSession = _site.SignIn("admin")
                s.Get("OofConfig.aspx")
                s.Check("chkSetPublic")
                s.SetField("txtPublic", folder)
                ' Saved and reloaded before the recreate, so the recreate runs with the public
                ' folder option in effect.
                s.Click("bnSave")
                s.Get("OofConfig.aspx")
                s.Click("bnStartRecreate")
                Assert.EndsWith("/OofConfig.aspx", s.Url.AbsolutePath)
                ' The option off again for the other tests.
                s.Check("chkSetPublic", False)
                s.Click("bnSave")
            End Using
        Finally
            File.WriteAllBytes(SettingsFile(), original)
        End Try
        pub = XDocument.Load(publicFile)
        ' The folder is found by its name, which is the element's text value.
        Dim folderId As String = pub.Root.Element("folders").Elements("folder").First(Function(f) f.Value = folder).Attribute("id").Value
        ' The copy must sit in that folder with a subject ending in the notes in square brackets.
        Assert.Contains(pub.Root.Element("items").Elements("item"), Function(i) i.Attribute("folder").Value = folderId AndAlso
            i.Elements("p").Any(Function(p) p.Attribute("n").Value = "Subject" AndAlso p.Value.EndsWith("[" & notes & "]")))
    End Sub

    ' Each change of the access table is in the users-table contact, and decides on the next
    ' sign-in whether the user is an administrator.
    <Fact>
    Public Sub AccessTableChangesWhoIsAdminOnTheNextSignIn()
        ' carla starts without administrator rights.
        Assert.False(IsAdmin("carla"))
        Using s As WebSession = _site.SignIn("admin")
            s.Get("OofUsers2.aspx")
            s.SetField("cbNewUser", "carla")
            s.Click("bnAddUser")
            Dim row As Integer = RowOf(s, "carla@galnetix.test")
            ' The first three plain cells are the mail, the user name and the alias, here all
            ' taken from the chosen user.
            Assert.Equal({"carla@galnetix.test", "carla", "carla"}, Rows(s)(row).Take(3))
            ' A second add of the same user is refused.
            s.SetField("cbNewUser", "carla")
            s.Click("bnAddUser")
            ' A duplicate add shows the message and leaves exactly one row for carla.
            Assert.Contains("User already exists", s.Html)
            Assert.Single(Rows(s), Function(r) r(0) = "carla@galnetix.test")
            ' The row index found above is the grid's edit argument.
            s.Click("Grid", "Edit$" & row)
            s.Check("addbUserIsAdmin")
            s.Click("UpdateButton")
        End Using
        ' The users-table contact holds the whole table in its body; each field is an element in a
        ' fixed order, so the exact run including bUserIsAdmin True must be there.
        Assert.Contains(Contacts(_site.Store), Function(c) c.Key = "_ci-oof-users@defaultdomain.com" AndAlso
            c.Value.Contains("<Usr_id>carla@galnetix.test</Usr_id><Username>carla</Username><UserAlias>carla</UserAlias><Language>en</Language><ShowForwardPanel>False</ShowForwardPanel><ShowDateButton>False</ShowDateButton><bUserIsAdmin>True</bUserIsAdmin>"))
        ' The rights change takes effect on the next sign-in, with no restart.
        Assert.True(IsAdmin("carla"))
        Using s As WebSession = _site.SignIn("admin")
            s.Get("OofUsers2.aspx")
            ' The row is looked up again, since the page was reloaded in a new session.
            s.Click("Grid", "Delete$" & RowOf(s, "carla@galnetix.test"))
            Assert.Equal(-1, RowOf(s, "carla@galnetix.test"))
        End Using
        ' With the row gone, carla loses administrator rights on the next sign-in.
        Assert.False(IsAdmin("carla"))
    End Sub

    ' A group entry, a user picked from the address list and an entry typed into the grid.
    <Fact>
    Public Sub GroupAddressListPickAndGridInsertGoIntoTheTable()
        ' Unique group and typed address, so their rows cannot clash with rows from other tests or
        ' earlier runs.
        Dim group As String = "Team " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim typed As String = "x" & Guid.NewGuid().ToString("N").Substring(0, 8) & "@galnetix.test"
        Using s As WebSession = _site.SignIn("admin")
            s.Get("OofUsers2.aspx")
            s.SetField("cbNewGroup", group)
            s.Click("bnAddGroup")
            ' A group entry shows "$MemberOf=" plus the group name in each of its first three
            ' cells.
            Assert.Equal({"$MemberOf=" & group, "$MemberOf=" & group, "$MemberOf=" & group}, Rows(s)(RowOf(s, "$MemberOf=" & group)).Take(3))

            ' The "<Select user...>" entry posts back to the address list page; the accepted pick
            ' comes back only as the cbNewUser value and is not yet added to the table.
            s.SetField("cbNewUser", "<Select user...>")
            s.PostBack("cbNewUser")
            Assert.EndsWith("/OofGal.aspx", s.Url.AbsolutePath)
            s.SetField("tbSearchFor", "ben")
            s.Click("btnSearch")
            s.Click("gvGalUser", "Select$0")
            s.Click("btnAccept1")
            Assert.EndsWith("/OofUsers2.aspx", s.Url.AbsolutePath)
            Assert.Equal("ben@galnetix.test", Field(s, "cbNewUser"))

            ' The insert row opens with the argument -1, as it belongs to no existing row.
            s.Click("Grid", "InitInsert$-1")
            s.SetField("addUsr_id", typed)
            s.SetField("addUsername", "x")
            s.SetField("addLanguage", "de")
            s.Click("UpdateButton")
            ' The typed user name "x" also shows as the alias cell.
            Assert.Equal({typed, "x", "x", "de"}, Rows(s)(RowOf(s, typed)).Take(4))
        End Using
    End Sub

#Region "Rules"

    ' The values Save writes (Fill: cloud password and customer ID already encrypted; the Exchange
    ' account from the global settings, encrypted by the writer) come back the same in a new session.
    <Fact>
    Public Sub SettingsFileWrittenBySaveReadsBackTheSame()
        ' A temporary file, so the site's own settings file is not touched.
        Dim file As String = Path.GetTempFileName()
        Try
            ' PassWord_Crypt makes the stored form and PassWord_EnCrypt turns it back, as the
            ' assertions below rely on.
            Dim crypt As New CryptEncrypt
            Dim cs As CloudSettings = _site.UseSession()
            ' Values with quotes, ampersands, angle brackets and non-ASCII letters check that the
            ' writer escapes and encodes them and the reader restores them.
            Dim s As New clsTorriLorSettings With {.INI_AllUsersGroup = "Everyone", .INI_StartUpLanguage = "en", .INI_NoActiveDirectory = True,
                .INI_Loglevel = 3, .INI_CloudMode = True, .INI_CloudServerDomain = "galnetix.test",
                .INI_CloudServerPass = crypt.PassWord_Crypt("p&ss ""<wörd>"""), .INI_CloudWCI = crypt.PassWord_Crypt("C0100042")}
            s.INI_DefineLanguage.Add(New clsLanguage With {.Recognition = "de", .Description = "Deutsch"})
            s.INI_DefineLanguage.Add(New clsLanguage With {.Recognition = "fr", .Description = "Français"})
            With cs.GlobalSettings
                .ExchangeServer = "exchange.galnetix.test"
                .User = "oofservice"
                .Password = "Sérvice1!&<"
                .Domain = "galnetix"
                .EWSMail = "oofservice@galnetix.test"
                .EWSServerUrl = "https://exchange.galnetix.test/EWS/Exchange.asmx"
                .EWSSettingsUrl = "https://exchange.galnetix.test/a?b=1&c=2"
            End With
            clsOoFXML.XMLWriterOof(file, s)

            ' The new session is opened before the read, so the Exchange values checked on it can
            ' only come back through XMLReaderOof.
            Dim back As CloudSettings = _site.UseSession()
            Dim r As clsTorriLorSettings = clsOoFXML.XMLReaderOof(file)
            Assert.Equal({"Everyone", "en", "galnetix.test"}, {r.INI_AllUsersGroup, r.INI_StartUpLanguage, r.INI_CloudServerDomain})
            Assert.Equal({True, True}, {r.INI_NoActiveDirectory, r.INI_CloudMode})
            Assert.Equal(3, r.INI_Loglevel)
            ' Languages must come back in the order they were added, each as recognition and
            ' description.
            Assert.Equal({"de;Deutsch", "fr;Français"}, r.INI_DefineLanguage.Select(Function(l) l.Recognition & ";" & l.Description))
            Assert.Equal("p&ss ""<wörd>""", crypt.PassWord_EnCrypt(r.INI_CloudServerPass))
            Assert.Equal("C0100042", crypt.PassWord_EnCrypt(r.INI_CloudWCI))
            With back.GlobalSettings
                Assert.Equal({"exchange.galnetix.test", "oofservice", "Sérvice1!&<", "galnetix", "oofservice@galnetix.test", "https://exchange.galnetix.test/EWS/Exchange.asmx", "https://exchange.galnetix.test/a?b=1&c=2"},
                             {.ExchangeServer, .User, .Password, .Domain, .EWSMail, .EWSServerUrl, .EWSSettingsUrl})
            End With
        Finally
            ' Paired with UseSession; the temporary file goes too.
            SiteFixture.EndSession()
            IO.File.Delete(file)
        End Try
    End Sub

    ' The table is written as the users contact's body and read back from its plain text; a new
    ' table replaces the old one. Run on a store of its own (the site's table stays as it is).
    <Fact>
    Public Sub UsersTableWrittenToTheContactReadsBackTheSame()
        ' A store folder of its own with a unique name, removed with all its contents at the end.
        Dim store As String = Path.Combine(Path.GetTempPath(), "galnetix-users-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(store)
        ' Only the directory is copied; the service mailbox file that Contacts reads is expected
        ' to appear in this store through the writes below.
        File.Copy(Path.Combine(_site.Root, "stubs", "Independentsoft.Exchange", "SampleStore", "directory.xml"), Path.Combine(store, "directory.xml"))
        Try
            Dim cs As CloudSettings = _site.UseSession(store)
            ' An older table written first, which the second create must replace.
            cs.cWS.Service_UsersTable_Create(New List(Of UsersTableReader) From {
                New UsersTableReader With {.Usr_id = "old@galnetix.test", .Username = "old", .UserAlias = "old", .Language = "de", .ShowOnlyThisGrp = ""}})
            ' An alias with angle brackets and an ampersand and a group list with ";" check that
            ' the contact body round-trips such text.
            Dim table As New List(Of UsersTableReader) From {
                New UsersTableReader With {.Usr_id = "anna@galnetix.test", .Username = "anna", .UserAlias = "Anna <A&B>", .Language = "en",
                    .ShowForwardPanel = True, .ShowDateButton = False, .bUserIsAdmin = True, .ShowOnlyThisGrp = "Sales;R&D"},
                New UsersTableReader With {.Usr_id = "$MemberOf=Sales", .Username = "$MemberOf=Sales", .UserAlias = "$MemberOf=Sales", .Language = "de",
                    .ShowForwardPanel = False, .ShowDateButton = True, .bUserIsAdmin = False, .ShowOnlyThisGrp = ""}}
            cs.cWS.Service_UsersTable_Create(table)

            Dim back As List(Of UsersTableReader) = _site.UseSession(store).cWS.Service_UsersTable_Read_All()
            ' Every field is joined with "|" per entry and the sequences compared in order, so the
            ' read must keep the written order.
            Assert.Equal(
                table.Select(Function(u) String.Join("|", u.Usr_id, u.Username, u.UserAlias, u.Language, u.ShowForwardPanel, u.ShowDateButton, u.bUserIsAdmin, u.ShowOnlyThisGrp)),
                back.Select(Function(u) String.Join("|", u.Usr_id, u.Username, u.UserAlias, u.Language, u.ShowForwardPanel, u.ShowDateButton, u.bUserIsAdmin, u.ShowOnlyThisGrp)))
            ' Exactly one users contact after two creates: the second replaced the first instead
            ' of adding another.
            Assert.Single(Contacts(store), Function(c) c.Key = "_ci-oof-users@defaultdomain.com")
        Finally
            SiteFixture.EndSession()
            Directory.Delete(store, True)
        End Try
    End Sub

#End Region

End Class
