Imports System.Globalization
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

''' <summary>
''' The overview (default.aspx) and the new/edit absence wizard
''' (OofAction → OofAction2 → OofAction3), through the running site.
''' </summary>
<Collection("site")>
Public Class OverviewWizardTests

    Private ReadOnly _site As SiteFixture

    Public Sub New(site As SiteFixture)
        _site = site
    End Sub

    Private Shared Function Day(d As Date) As String
        Return d.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    ' Step 1 of the wizard from the overview: subject, all-day dates, switch on the start date.
    Private Shared Sub StartAbsence(s As WebSession, subject As String, first As Date, last As Date)
        s.Get("default.aspx")
        s.Click("btnNew")
        s.SetField("cboSubject", subject)
        s.SetField("jsccStartDate", Day(first))
        s.SetField("jsccEndDate", Day(last))
        s.SetField("jsccSwitchDate", Day(first))
        s.Click("btnSave")
    End Sub

    ' The overview grid's rows as cell texts; the first cell starts with the subject.
    Private Shared Function Rows(s As WebSession) As List(Of String())
        Return Regex.Matches(s.Html, "<tr id=""[^""]*_gvAppointments_r\d+""[^>]*>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match).
            Select(Function(r) Regex.Matches(r.Groups(1).Value, "<td[^>]*>(.*?)</td>").Cast(Of Match).Select(Function(c) WebUtility.HtmlDecode(Regex.Replace(c.Groups(1).Value, "<[^>]+>", " "))).ToArray()).ToList()
    End Function

    Private Shared Function RowOf(s As WebSession, subject As String) As Integer
        Return Rows(s).FindIndex(Function(r) r(0).StartsWith(subject & " "))
    End Function

    Private Function Mailbox(mail As String) As XElement
        Return XDocument.Load(Path.Combine(_site.Store, "mailboxes", mail & ".xml")).Root
    End Function

    <Fact>
    Public Sub WizardSavesRunningAbsenceSwitchesOofOnWithDeputyAndInOfficeEndsIt()
        Dim subject As String = "Trip " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using s As WebSession = _site.SignIn("anna")
            StartAbsence(s, subject, Today.AddDays(-1), Today.AddDays(2))
            Assert.EndsWith("/OofAction2.aspx", s.Url.AbsolutePath)
            s.Click("btnSearchOpen")
            s.SetField("tbSearchFor", "ben")
            s.Click("btnSearch")
            s.Click("gvForwardUser", "Select$0")
            s.Click("btnAccept")
            s.Click("btnSave")
            Assert.EndsWith("/OofAction3.aspx", s.Url.AbsolutePath)
            s.Click("btnSave")
            s.Click("btnYes")
            Assert.EndsWith("/Default.aspx", s.Url.AbsolutePath)

            Dim row As String() = Rows(s)(RowOf(s, subject))
            Assert.Equal({Today.AddDays(-1).ToString("MM/dd/yyyy", CultureInfo.InvariantCulture), Today.AddDays(2).ToString("MM/dd/yyyy", CultureInfo.InvariantCulture), "Ben Becker [ben@galnetix.test]"}, {row(1), row(3), row(6)})
            Assert.EndsWith("rbOoFEnabled", s.Fields.First(Function(f) f.Key.EndsWith("$OofState")).Value)

            ' Exchange holds OOF on with the template filled from the absence and the deputy, and the forward rule.
            Dim anna As XElement = Mailbox("anna@galnetix.test")
            Assert.Equal("Enabled", anna.Element("oof").Attribute("state").Value)
            Dim external As String = anna.Element("oof").Element("external").Value
            Assert.Contains(Today.AddDays(2).ToString("dd.MM.yyyy"), external)
            Assert.Contains("Ben Becker [ben@galnetix.test]", external)
            Assert.DoesNotContain("##", external)
            Assert.Contains("ben@galnetix.test", anna.Element("rules").Elements("rule").Select(Function(r) r.Element("actions").Value))

            ' Editing it asks the switch question before anything is removed: leaving there keeps
            ' the absence, Yes replaces it.
            For Each answer As String In {Nothing, "btnYes"}
                s.Click("gvAppointments", "EditAppointment$" & RowOf(s, subject))
                s.Click("btnSave")
                s.Click("btnSave")
                s.Click("btnSave")
                If answer Is Nothing Then s.Get("default.aspx") Else s.Click(answer)
                Assert.Single(Rows(s).FindAll(Function(r) r(0).StartsWith(subject & " ")))
            Next

            ' "In office": the running absence ends yesterday, OOF is off, the forward rule is gone.
            s.Click("btnDeactivate")
            Assert.Equal(Today.AddDays(-1).ToString("MM/dd/yyyy", CultureInfo.InvariantCulture), Rows(s)(RowOf(s, subject))(3))
            anna = Mailbox("anna@galnetix.test")
            Assert.Equal("Disabled", anna.Element("oof").Attribute("state").Value)
            Assert.Empty(anna.Element("rules").Elements("rule"))

            ' One that starts today has no past part: "In office" removes it.
            StartAbsence(s, subject & "b", Today, Today.AddDays(1))
            s.Click("btnSave")
            s.Click("btnSave")
            s.Click("btnYes")
            s.Click("btnDeactivate")
            Assert.Equal(-1, RowOf(s, subject & "b"))
        End Using
    End Sub

    <Fact>
    Public Sub OverviewEditsAbsenceInPlaceAndDeletesIt()
        Dim subject As String = "Course " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim first As Date = Today.AddDays(20 + New Random().Next(100))
        Using s As WebSession = _site.SignIn("anna")
            StartAbsence(s, subject, first, first.AddDays(1))
            s.Click("btnSave")
            s.Click("btnSave")
            Assert.EndsWith("/Default.aspx", s.Url.AbsolutePath)

            ' The row's context menu: the absence's id from the row (data-ItemID) to showPreview, whose
            ' EditItem names the wizard's first step, which then shows this absence.
            Dim itemId As String = Regex.Match(s.Html, "<tr [^>]*data-ItemID=""([^""]+)""[^>]*>\s*<td>" & subject).Groups(1).Value
            Assert.Equal("{""d"":""oofaction.aspx""}", s.PostJson("default.aspx/showPreview", "{""exchangeId"":""" & itemId & """,""sMode"":""EditItem""}"))
            s.Get("oofaction.aspx")
            Assert.Equal(subject, s.Fields.First(Function(f) f.Key.EndsWith("$cboSubject")).Value)
            s.Get("default.aspx")

            s.Click("gvAppointments", "EditAppointment$" & RowOf(s, subject))
            Assert.EndsWith("/OofAction.aspx", s.Url.AbsolutePath)
            Assert.Equal(subject, s.Fields.First(Function(f) f.Key.EndsWith("$cboSubject")).Value)
            Assert.Equal(Day(first), s.Fields.First(Function(f) f.Key.EndsWith("$jsccStartDate")).Value)
            s.SetField("jsccEndDate", Day(first.AddDays(3)))
            s.Click("btnSave")
            s.Click("btnSave")
            s.Click("btnSave")
            Dim mine As List(Of String()) = Rows(s).FindAll(Function(r) r(0).StartsWith(subject & " "))
            Assert.Equal(first.AddDays(3).ToString("MM/dd/yyyy", CultureInfo.InvariantCulture), Assert.Single(mine)(3))

            s.Click("gvAppointments", "DeleteAppointment$" & RowOf(s, subject))
            s.Click("btnYes")
            Assert.Equal(-1, RowOf(s, subject))
            Assert.DoesNotContain(subject, File.ReadAllText(Path.Combine(_site.Store, "mailboxes", "oofservice@galnetix.test.xml")))
        End Using
    End Sub

    ' New series (default.aspx → OofActionSerie.aspx → OofAction2 → OofAction3): a weekly series over
    ' three weeks is one recurring item in the service calendar, listed as its three occurrences.
    <Fact>
    Public Sub NewSeriesSavesWeeklySeriesListedAsItsOccurrences()
        Dim subject As String = "Weekly " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim first As Date = Today.AddDays(260 + New Random().Next(100))
        Using s As WebSession = _site.SignIn("anna")
            s.Get("default.aspx")
            s.Click("btnNewSerie")
            Assert.EndsWith("/OofActionSerie.aspx", s.Url.AbsolutePath)
            s.SetField("cboSubject", subject)
            s.SetField("jsccStartDate", Day(first))
            s.SetField("jsccEndDate", Day(first))
            s.SetField("jsccSwitchDate", Day(first))
            s.SetField("cboPattern", "Weekly")
            s.SetField("jsccSerieEndDate", Day(first.AddDays(14)))
            s.Click("btnSave")
            s.Click("btnSave")
            s.Click("btnSave")
            Assert.EndsWith("/Default.aspx", s.Url.AbsolutePath)

            Assert.Equal({0, 7, 14}.Select(Function(d) first.AddDays(d).ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)),
                         Rows(s).FindAll(Function(r) r(0).StartsWith(subject & " ")).Select(Function(r) r(1)))
            Dim series As XElement = Assert.Single(Mailbox("oofservice@galnetix.test").Element("items").Elements("item"),
                                                   Function(i) i.Elements("p").Any(Function(p) p.Value.Contains("|" & subject & "|")))
            Dim prop = Function(name As String) series.Elements("p").Single(Function(p) p.Attribute("n").Value = name).Value
            Assert.Equal({"Weekly", Day(first), Day(first.AddDays(14))}, {prop("RecurrencePattern"), prop("RecurrenceStart"), prop("RecurrenceEnd")})

            ' The row menu's preview of the second occurrence shows that occurrence.
            Dim second As String = Regex.Matches(s.Html, "<tr [^>]*data-ItemID=""([^""]+)""[^>]*>\s*<td>" & subject)(1).Groups(1).Value
            s.PostJson("default.aspx/showPreview", "{""exchangeId"":""" & second & """,""sMode"":""DisplayPreview""}")
            Assert.Equal(HttpStatusCode.OK, s.Get("oofaction3.aspx"))
            Assert.Contains(first.AddDays(7).ToString("dd.MM.yyyy", CultureInfo.InvariantCulture), s.Html)
        End Using
    End Sub

    ' Previous from step 2 of a daily series shows the series page with Daily and its end date, and
    ' Next from there still saves the daily series.
    <Fact>
    Public Sub SeriesPageKeepsPatternAndEndDateOnPrevious()
        Dim subject As String = "Daily " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim first As Date = Today.AddDays(246 + New Random().Next(12))
        Using s As WebSession = _site.SignIn("anna")
            s.Get("default.aspx")
            s.Click("btnNewSerie")
            Assert.Equal("Weekly", s.Fields.First(Function(f) f.Key.EndsWith("$cboPattern")).Value)
            s.SetField("cboSubject", subject)
            s.SetField("jsccStartDate", Day(first))
            s.SetField("jsccEndDate", Day(first))
            s.SetField("jsccSwitchDate", Day(first))
            s.SetField("cboPattern", "Daily")
            s.SetField("jsccSerieEndDate", Day(first.AddDays(2)))
            s.Click("btnSave")
            s.Click("btnPrevious")
            Assert.EndsWith("/OofActionSerie.aspx", s.Url.AbsolutePath)
            Assert.Equal({"Daily", Day(first.AddDays(2))}, {"$cboPattern", "$jsccSerieEndDate"}.Select(Function(n) s.Fields.First(Function(f) f.Key.EndsWith(n)).Value))
            s.Click("btnSave")
            s.Click("btnSave")
            s.Click("btnSave")
            Assert.Equal({0, 1, 2}.Select(Function(d) first.AddDays(d).ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)),
                         Rows(s).FindAll(Function(r) r(0).StartsWith(subject & " ")).Select(Function(r) r(1)))
        End Using
    End Sub

    ' Service_Appointment_GetConflicts: inside, enclosing, overlapping start and end are refused
    ' on OofAction's Save; a period right after the absence is not.
    <Fact>
    Public Sub OofActionRefusesOverlappingAbsence()
        Dim first As Date = Today.AddDays(140 + New Random().Next(100))
        Using s As WebSession = _site.SignIn("anna")
            StartAbsence(s, "Base " & first.Ticks, first, first.AddDays(4))
            s.Click("btnSave")
            s.Click("btnSave")
            For Each period As Integer() In {({1, 2}), ({-1, 5}), ({-2, 0}), ({4, 6})}
                StartAbsence(s, "Clash", first.AddDays(period(0)), first.AddDays(period(1)))
                Assert.EndsWith("/OofAction.aspx", s.Url.AbsolutePath)
                Assert.Contains("Schedule item conficts with a exist item!", s.Html)
            Next
            StartAbsence(s, "After", first.AddDays(5), first.AddDays(6))
            Assert.EndsWith("/OofAction2.aspx", s.Url.AbsolutePath)
            ' The all-day absence ends at the start of the next day, which is still free.
            StartAbsence(s, "Day after", first.AddDays(5), first.AddDays(5))
            Assert.EndsWith("/OofAction2.aspx", s.Url.AbsolutePath)
            ' A cleared switch date is saved as the start date.
            s.Click("btnPrevious")
            s.SetField("jsccSwitchDate", "")
            s.Click("btnSave")
            Assert.EndsWith("/OofAction2.aspx", s.Url.AbsolutePath)
            s.Click("btnPrevious")
            Assert.Equal(Day(first.AddDays(5)), s.Fields.First(Function(f) f.Key.EndsWith("$jsccSwitchDate")).Value)
        End Using
    End Sub

    ' clsOoFReplacement.ReplaceTxTVariable: fields, lines of empty fields dropped, dates in the
    ' default and in an own format, internal/external lines, forward true/false lines.
    <Fact>
    Public Sub ReplaceTxTVariableFillsFieldsAndDropsLinesByRule()
        Dim r As New clsOoFReplacement
        Dim settings As New Settings
        Dim user As New OofUser("anna@galnetix.test") With {.givenName = "Anna", .sn = "Adler",
            .oofFrom = New Date(2026, 3, 5).ToString(), .oofTo = New Date(2026, 3, 9).ToString()}
        Dim nl As String = vbCrLf
        Dim text As String = "Hello ##givenName ##sn" & nl & "Phone: ##telephoneNumber" & nl &
            "From ##ooffrom to x ##oofformatto(yyyy-MM-dd)" & nl & "Ext ##oofexternal" & nl & "Int ##oofinternal" & nl &
            "Fwd ##oofforwardusertrue ##oofforwarduser" & nl & "NoFwd ##oofforwarduserfalse" & nl & "End"

        Assert.Equal("Hello Anna Adler" & nl & "From 05.03.2026 to x 2026-03-09" & nl & "Ext " & nl & "NoFwd " & nl & "End",
                     r.ReplaceTxTVariable(user, text, True, settings))
        ' The line of an empty field goes also when it ends the text.
        Assert.Equal("Hello Anna Adler", r.ReplaceTxTVariable(user, "Hello ##givenName ##sn" & nl & "Phone: ##telephoneNumber", True, settings))

        ' A line for an open end time stays, and logonWorkstations is not read as l and a rest,
        ' in text and in HTML.
        user.l = "Berlin"
        user.logonWorkstations = "PC1"
        Assert.Equal("Open end" & nl & "At PC1 in Berlin", r.ReplaceTxTVariable(user, "Open end##oofNotTimeTo" & nl & "At ##logonWorkstations in ##l", True, settings))
        Assert.Contains("At PC1 in Berlin", r.ReplaceHTMVariable(user, "<p>At ##logonWorkstations in ##l</p>", True, settings))

        user.AltRecipient = "Ben Becker"
        Assert.Equal("Hello Anna Adler" & nl & "From 05.03.2026 to x 2026-03-09" & nl & "Int " & nl & "Fwd  Ben Becker" & nl & "End",
                     r.ReplaceTxTVariable(user, text, False, settings))
    End Sub

End Class
