Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' Admin jobs: groups (OoFGroups.aspx), subjects (OofSubject.aspx), templates
''' (OoFTemplates.aspx) and the template editor (disclaimereditor.aspx), signed in as admin.
''' </summary>
<Collection("site")>
Public Class GroupsSubjectsTemplatesTests

    ''' <summary>
    ''' This fixture is shared by every test in the "site" collection, so anything a test changes in
    ''' site settings or data stays visible to later tests unless the test undoes it.
    ''' </summary>
    Private ReadOnly _site As SiteFixture

    Public Sub New(site As SiteFixture)
        _site = site
    End Sub

    ''' <summary>The cells of each grid row (decoded), in the order shown.</summary>
    Private Shared Function Rows(s As WebSession) As List(Of String())
        ' This matches only rows whose id ends in _Grid_r plus digits. Within each row it takes
        ' only cells that hold plain text, so a cell containing markup is dropped and later cells
        ' shift left. For example, <td>A</td><td><a>x</a></td><td>B</td> gives {"A","B"}. Entities
        ' are decoded, so R&amp;D comes back as R&D.
        Return Regex.Matches(s.Html, "<tr id=""[^""]*_Grid_r\d+""[^>]*>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match).
            Select(Function(r) Regex.Matches(r.Groups(1).Value, "<td>([^<]*)</td>").Cast(Of Match).Select(Function(c) WebUtility.HtmlDecode(c.Groups(1).Value)).ToArray()).ToList()
    End Function

    ''' <summary>
    ''' Returns the index of the first row whose first cell equals the text, or -1 when there is
    ''' none. Callers pass this index straight into Grid commands such as "Edit$3", which assumes
    ''' the order of matched rows is the grid's own row numbering.
    ''' </summary>
    Private Shared Function RowOf(s As WebSession, firstCell As String) As Integer
        Return Rows(s).FindIndex(Function(r) r.Length > 0 AndAlso r(0) = firstCell)
    End Function

    Private Shared Function Body(s As WebSession) As String
        ' First throws if the page has no field ending in $BodyTextBox. The value is trimmed, so
        ' surrounding whitespace never affects the comparisons.
        Return s.Fields.First(Function(f) f.Key.EndsWith("$BodyTextBox")).Value.Trim()
    End Function

    ''' <summary>Creates a template through the editor; returns its name in the list.</summary>
    Private Shared Function NewTemplate(s As WebSession, name As String, html As String) As String
        ' An empty oofName opens the editor for a new template.
        s.Get("disclaimereditor.aspx?oofName=")
        s.SetField("NameTextBox", name)
        s.SetField("BodyTextBox", html)
        s.Click("SaveButton")
        ' Saving rewrites the name, so the row is found by the name's last 8 characters plus
        ' ".htm", and the last such row is taken. For example, "Editor-1a2b3c4d" is found by
        ' "1a2b3c4d.htm". Last throws when no row matches.
        Return Rows(s).Select(Function(r) r(0)).Last(Function(n) n.EndsWith(name.Substring(name.Length - 8) & ".htm"))
    End Function

    ' The group list is written as the HTML body of the groups contact and read back from its plain
    ' text: each step is checked from a new session, which reads the contact again.
    <Fact>
    Public Sub GroupIsInsertedEditedAndDeletedInTheGroupsContact()
        ' The ampersand and quotes check that encoding survives the round trip. Eight hex
        ' characters of a new GUID keep the name distinct from other runs.
        Dim name As String = "R&D ""Ops"" " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using s As WebSession = _site.SignIn("admin")
            s.Get("OoFGroups.aspx")
            s.Click("AddButton")
            Assert.Contains("<option value=""Sales"">", s.Html) ' from the customer's ad_groups_msgraph.json
            s.SetField("VariableComboBox", name)
            s.SetField("SearchForComboBox", "50")
            s.SetField("ReplaceWithComboBox", "Standard.htm")
            s.Check("openEndCheckBox")
            s.Click("UpdateButton")
        End Using
        Using s As WebSession = _site.SignIn("admin")
            s.Get("OoFGroups.aspx")
            Dim row As Integer = RowOf(s, name)
            ' The first four cells are the name, the search-for value, the replace-with template
            ' and the open-end flag, which shows as "True".
            Assert.Equal({name, "50", "Standard.htm", "True"}, Rows(s)(row).Take(4))
            s.Click("Grid", "Edit$" & row)
            s.SetField("SearchForComboBox", "100")
            s.Click("UpdateButton")
        End Using
        Using s As WebSession = _site.SignIn("admin")
            s.Get("OoFGroups.aspx")
            Dim row As Integer = RowOf(s, name)
            Assert.Equal("100", Rows(s)(row)(1))
            s.Click("Grid", "Delete$" & row)
        End Using
        Using s As WebSession = _site.SignIn("admin")
            s.Get("OoFGroups.aspx")
            Assert.Equal(-1, RowOf(s, name))
        End Using
        ' Even after the group is deleted, the groups contact must still be present in the test
        ' store's mailbox file.
        Assert.Contains("_ci-oof-groups@defaultdomain.com", File.ReadAllText(Path.Combine(_site.Store, "mailboxes", "oofservice@galnetix.test.xml")))
    End Sub

    <Fact>
    Public Sub SubjectIsInsertedEditedMadeDefaultOfferedOnOofActionAndDeleted()
        Dim id As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        Using s As WebSession = _site.SignIn("admin")
            s.Get("OofConfig.aspx")
            ' The subject list opened next belongs to the language chosen here.
            s.SetField("cbLng", "EN")
            s.Click("bnSubjectList")
            Assert.EndsWith("/OofSubject.aspx", s.Url.AbsolutePath)
            ' The current default is kept so it can be restored at the end, leaving other tests
            ' with the site as they found it.
            Dim oldDefault As String = s.Fields.First(Function(f) f.Key.EndsWith("$cboDefaultSubject")).Value
            s.Click("AddButton")
            s.SetField("SubjectComboBox", "Course " & id)
            s.SetField("CategoryComboBox", "Blue")
            s.Click("UpdateButton")
            s.Click("Grid", "Edit$" & RowOf(s, "Course " & id))
            s.SetField("SubjectComboBox", "Seminar " & id)
            s.Click("UpdateButton")
            ' After the rename, the old subject text must no longer be listed.
            Assert.Equal(-1, RowOf(s, "Course " & id))
            Assert.Equal("Blue", Rows(s)(RowOf(s, "Seminar " & id))(1))
            ' The default list offers each subject once.
            Dim list As String = Regex.Match(s.Html, "cboDefaultSubject_List"">(.*?)</datalist>", RegexOptions.Singleline).Groups(1).Value
            Dim offered As List(Of String) = Regex.Matches(list, "<option value=""([^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList()
            ' Distinct keeps the order of first occurrences, so the two sequences are equal only
            ' when nothing repeats. For example, {A, B, A} becomes {A, B} and the assertion fails.
            Assert.Equal(offered.Distinct(), offered)
            s.SetField("cboDefaultSubject", "Seminar " & id)
            s.Click("bnDefaultOK")

            ' Another user's new absence offers the subject and preselects the default.
            Using anna As WebSession = _site.SignIn("anna")
                anna.Click("btnNew")
                Assert.EndsWith("/OofAction.aspx", anna.Url.AbsolutePath)
                Assert.Contains("<option value=""Seminar " & id & """>", anna.Html)
                Assert.Equal("Seminar " & id, anna.Fields.First(Function(f) f.Key.EndsWith("$cboSubject")).Value)
            End Using

            ' The old default is restored before the test subject is deleted.
            s.SetField("cboDefaultSubject", oldDefault)
            s.Click("bnDefaultOK")
            s.Click("Grid", "Delete$" & RowOf(s, "Seminar " & id))
            Assert.Equal(-1, RowOf(s, "Seminar " & id))
        End Using
    End Sub

    ' Template names are cleaned on save (umlauts and ß spelled out, spaces to dashes, ".htm" added).
    <Fact>
    Public Sub TemplateIsListedPreviewedOpenedForEditingAndDeleted()
        Dim id As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        Using s As WebSession = _site.SignIn("admin")
            Dim name As String = NewTemplate(s, "Grüße Äste Öl " & id, "<p>Hello <b>" & id & "</b></p>")
            ' For example, "Grüße Äste Öl 1a2b3c4d" is saved as "Gruesse-Aeste-Oel-1a2b3c4d.htm".
            Assert.Equal("Gruesse-Aeste-Oel-" & id & ".htm", name)
            ' EndsWith is case-sensitive, so the redirect must use exactly this casing, which
            ' differs from the OoFTemplates.aspx address used for Get.
            Assert.EndsWith("/OOFTemplates.aspx", s.Url.AbsolutePath)

            s.Click("Grid", "Select$" & RowOf(s, name))
            ' The preview shows the saved HTML as plain text, so "<p>Hello <b>id</b></p>" is
            ' expected to read "Hello id".
            Assert.Equal("Hello " & id, Body(s))

            s.Click("Grid", "Edit$" & RowOf(s, name))
            Assert.Equal("/disclaimereditor.aspx?oofName=" & name, s.Url.PathAndQuery)
            Assert.Equal(name, s.Fields.First(Function(f) f.Key.EndsWith("$NameTextBox")).Value)

            s.Get("OoFTemplates.aspx")
            s.Click("Grid", "Delete$" & RowOf(s, name))
            Assert.Equal(-1, RowOf(s, name))
        End Using
        ' Deleting the template must also remove its entry from the store's mailbox file.
        Assert.DoesNotContain("_ci-oof-template_Gruesse-Aeste-Oel-" & id, File.ReadAllText(Path.Combine(_site.Store, "mailboxes", "oofservice@galnetix.test.xml")))
    End Sub

    <Fact>
    Public Sub EditorOffersVariablesTogglesSourceLoadsStandardTextSavesAndCancels()
        Dim id As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        Using s As WebSession = _site.SignIn("admin")
            Dim name As String = NewTemplate(s, "Editor-" & id, "<p>Old</p>")
            s.Get("disclaimereditor.aspx?oofName=" & name)
            Assert.Contains("<h2>Edit template</h2>", s.Html)
            Assert.Equal("Old", Body(s))
            ' AutoText lists: the general and the absence variables, the second list with ##.
            Assert.Contains(">@@givenName<", Regex.Replace(s.Html, "\s", ""))
            Assert.Contains(">##ooffrom<", Regex.Replace(s.Html, "\s", ""))

            s.SetField("BodyTextBox", "<img src=""/disclaimerimage.aspx?filename=logo.png"">")
            ' The toggle is both set and posted back. In source view the image handler URL is
            ' expected as images/logo.png, and switching back must restore the handler URL
            ' exactly.
            s.Check("SourceButton")
            s.PostBack("SourceButton")
            Assert.Equal("<img src=""images/logo.png"">", Body(s))
            s.Check("SourceButton", False)
            s.PostBack("SourceButton")
            Assert.Equal("<img src=""/disclaimerimage.aspx?filename=logo.png"">", Body(s))

            s.Click("StandardTextButton")
            ' The standard text carries the ##ooffrom absence variable.
            Assert.Contains("##ooffrom", Body(s))
            s.Click("SaveButton")
            Assert.EndsWith("/OOFTemplates.aspx", s.Url.AbsolutePath)
            s.Click("Grid", "Select$" & RowOf(s, name))
            Assert.StartsWith("Thank you for your message.", Body(s))

            s.Get("disclaimereditor.aspx?oofName=" & name)
            ' Cancel must return to the list without saving.
            s.Click("CancelButton")
            Assert.EndsWith("/OOFTemplates.aspx", s.Url.AbsolutePath)

            ' With templates allowed per absence, a user picks it on OofAction and OofAction3 previews it.
            s.Get("OofConfig.aspx")
            ' Templates per absence are switched on for the site. The Finally block switches them
            ' off again even when an assertion fails, so later tests see the setting unchanged.
            s.Check("chkAllowTemplateInDate")
            s.Click("bnSave")
            Try
                Using carla As WebSession = _site.SignIn("carla")
                    carla.Click("btnNew")
                    carla.Click("btnGetTemplate")
                    carla.SetField("cboTemplates", name)
                    carla.PostBack("cboTemplates")
                    carla.SetField("cboSubject", "Out of office")
                    ' The test expects OofAction3 only after the second click on btnSave.
                    carla.Click("btnSave")
                    carla.Click("btnSave")
                    Assert.EndsWith("/OofAction3.aspx", carla.Url.AbsolutePath)
                    ' The srcdoc attribute is read raw, without decoding. It must contain text
                    ' from the standard template saved above.
                    Assert.Contains("I am back on ", Regex.Match(carla.Html, "iFrameExternal""[^>]*srcdoc=""([^""]*)").Groups(1).Value)
                End Using
            Finally
                s.Get("OofConfig.aspx")
                s.Check("chkAllowTemplateInDate", False)
                s.Click("bnSave")
            End Try
        End Using
    End Sub

End Class
