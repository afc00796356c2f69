Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' The mailbox jobs through the site (dashboard, address list, other mailbox, work-life balance,
''' layout), then the rules they rest on (in-time checks, working days, start switches).
''' </summary>
<Collection("site")>
Public Class MailboxLayoutTests

    Private ReadOnly _site As SiteFixture

    Public Sub New(site As SiteFixture)
        _site = site
    End Sub

    ' The text of the element whose id ends with the control's ID.
    Private Shared Function Text(s As WebSession, id As String) As String
        Dim m As Match = Regex.Match(s.Html, "id=""[^""]*_" & id & """[^>]*>([^<]*)<")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value).Trim(), Nothing)
    End Function

    ' The signed-in user the master's top navigation names.
    Private Shared Function NavUser(s As WebSession) As String
        Return Regex.Match(s.Html, "[\w.]+@galnetix\.test").Value
    End Function

    Private Function Mailbox(mail As String) As XDocument
        Return XDocument.Load(Path.Combine(_site.Store, "mailboxes", mail & ".xml"))
    End Function

    Private Shared Function WellKnownFolder(mb As XDocument, name As String) As XElement
        Return mb.Root.Element("folders").Elements("folder").First(Function(f) f.Attribute("wellKnown").Value = name)
    End Function

    Private Shared Function WlbFolder(mb As XDocument) As XElement
        Return mb.Root.Element("folders").Elements("folder").FirstOrDefault(Function(f) f.Value = "CI-Work-Life-Balance")
    End Function

    ' An absence of today for the user through the wizard, all day or from/to the given times;
    ' refused only when one overlaps already.
    Private Sub AbsenceToday(login As String, Optional fromTime As String = Nothing, Optional toTime As String = Nothing)
        Using s As WebSession = _site.SignIn(login)
            s.Click("btnNew")
            If fromTime IsNot Nothing Then
                s.Check("jcbOOF", False)
                s.PostBack("jcbOOF")
                s.SetField("jsccStartTime", fromTime)
                s.SetField("jsccEndTime", toTime)
            End If
            s.SetField("cboSubject", "Vacation")
            s.Click("btnSave")
            If s.Url.AbsolutePath.EndsWith("/OofAction2.aspx") Then
                s.Click("btnSave")
                s.Click("btnSave")
                ' Running now: the page asks whether to switch OOF on.
                If s.Url.AbsolutePath.EndsWith("/OofAction3.aspx") Then s.Click("btnNo")
                Assert.EndsWith("/Default.aspx", s.Url.AbsolutePath)
            Else
                Assert.Contains("Schedule item conficts with a exist item!", s.Html)
            End If
        End Using
    End Sub

    ' Start date, start time, end date, end time of the user's row on the dashboard.
    Private Shared Function DashboardRow(s As WebSession, mail As String) As String()
        Dim row As Match = Regex.Match(s.Html, "<tr id=""[^""]*gvAppointments_r\d+""[^>]*>(?:(?!</tr>).)*" & Regex.Escape(mail) & "(?:(?!</tr>).)*</tr>", RegexOptions.Singleline)
        Assert.True(row.Success, "no row of " & mail & " on the dashboard")
        Return Regex.Matches(row.Value, "<td>([^<]*)</td>").Cast(Of Match).Skip(2).Take(4).Select(Function(c) c.Groups(1).Value).ToArray()
    End Function

    ' ben's absence of today 08:00–17:00 (W. Europe), saved after the admin's first visit of the
    ' dashboard in this session: shown with its times, then in a second zone chosen on the page.
    <Fact>
    Public Sub DashboardListsTodaysAbsenceOfAUserWithItsTimesInTheChosenZone()
        Dim shown = Function(d As DateTime) {d.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture), d.ToString("HH:mm")}
        Using s As WebSession = _site.SignIn("admin")
            s.Get("Dashboard.aspx")
            AbsenceToday("ben", "08:00", "17:00")
            s.Get("Dashboard.aspx")
            Assert.Equal(shown(Today.AddHours(8)).Concat(shown(Today.AddHours(17))), DashboardRow(s, "ben@galnetix.test"))

            s.SetField("CTZComboBox", "Tokyo Standard Time")
            s.PostBack("CTZComboBox")
            Dim toTokyo = Function(d As DateTime) TimeZoneInfo.ConvertTime(DateTime.SpecifyKind(d, DateTimeKind.Unspecified), TimeZoneInfo.FindSystemTimeZoneById("W. Europe Standard Time"), TimeZoneInfo.FindSystemTimeZoneById("Tokyo Standard Time"))
            Assert.Equal(shown(toTokyo(Today.AddHours(8))).Concat(shown(toTokyo(Today.AddHours(17)))), DashboardRow(s, "ben@galnetix.test"))
        End Using
    End Sub

    ' The context menu's "SetGroup" (page method showPreview) opens the group deputy step for an
    ' absence; its address-list search puts the chosen deputy in.
    <Fact>
    Public Sub GroupDeputyStepOpensFromTheContextMenuAndTakesTheChosenDeputy()
        AbsenceToday("carla")
        Dim id As String = Mailbox("oofservice@galnetix.test").Root.Element("items").Elements("item").
            First(Function(i) i.Attribute("type").Value = "Appointment" AndAlso i.Elements("p").Any(Function(p) p.Attribute("n").Value = "Subject" AndAlso p.Value = "carla@galnetix.test")).Attribute("id").Value
        Using s As WebSession = _site.SignIn("carla")
            Assert.Equal("{""d"":""OofActionGroup.aspx""}", s.PostJson("default.aspx/showPreview", "{""exchangeId"":""" & id & """,""sMode"":""SetGroup""}"))
            s.Get("OofActionGroup.aspx")
            Assert.EndsWith("/OofActionGroup.aspx", s.Url.AbsolutePath)
            s.Click("btnSearchOpen")
            s.SetField("tbSearchFor", "anna")
            s.Click("btnSearch")
            s.Click("gvForwardUser", "Select$0")
            s.Click("btnAccept")
            Assert.Contains("value=""Anna Adler [anna@galnetix.test]""", s.Html)
        End Using
    End Sub

    <Fact>
    Public Sub AddressListReturnsTheChosenMailToTheAccessTableOrNothingOnCancel()
        Using s As WebSession = _site.SignIn("admin")
            s.Get("OofUsers2.aspx")
            s.SetField("cbNewUser", "<Select user...>")
            s.PostBack("cbNewUser")
            Assert.EndsWith("/OofGal.aspx", s.Url.AbsolutePath)
            s.SetField("tbSearchFor", "zzzz")
            s.Click("btnSearch")
            Assert.Contains("No data found.", s.Html)
            s.SetField("tbSearchFor", "car")
            s.Click("btnSearch")
            s.Click("gvGalUser", "Select$0")
            s.Click("btnAccept1")
            Assert.EndsWith("/OofUsers2.aspx", s.Url.AbsolutePath)
            Assert.Equal("carla@galnetix.test", s.Fields(s.Fields.Keys.First(Function(k) k.EndsWith("$cbNewUser"))))

            s.SetField("cbNewUser", "<Select user...>")
            s.PostBack("cbNewUser")
            s.Click("btnCancelSelection1")
            Assert.EndsWith("/OofUsers2.aspx", s.Url.AbsolutePath)
            Assert.Equal("", s.Fields(s.Fields.Keys.First(Function(k) k.EndsWith("$cbNewUser"))))
        End Using
    End Sub

    <Fact>
    Public Sub OtherMailboxAdminSwitchesAndCancelsAUserOpensAMailboxOfTheDelegates()
        Using s As WebSession = _site.SignIn("admin")
            s.Get("OofActionOM.aspx")
            s.SetField("tbSearchFor", "b")
            s.Click("btnSearch")
            Assert.Contains("_pnlWarning", s.Html)
            s.SetField("tbSearchFor", "be")
            s.Click("btnSearch")
            s.Click("gvGalUser", "Select$0")
            s.Click("btnAccept1")
            Assert.EndsWith("/Default.aspx", s.Url.AbsolutePath)
            Assert.Equal("ben@galnetix.test", NavUser(s))
            s.Get("OofActionOM.aspx")
            s.Click("btnCancelSelection1")
            Assert.Equal("admin@galnetix.test", NavUser(s))
        End Using
        ' User view: the delegates Exchange keeps for the own mailbox (ben for anna, none for ben).
        Using s As WebSession = _site.SignIn("ben")
            s.Get("OofActionOM.aspx")
            Assert.DoesNotContain("anna@galnetix.test", s.Html)
        End Using
        Using s As WebSession = _site.SignIn("anna")
            s.Get("OofActionOM.aspx")
            s.Click("gvForwardUser", "Select$0")
            s.Click("btnAccept")
            Assert.EndsWith("/Default.aspx", s.Url.AbsolutePath)
            Assert.Equal("ben@galnetix.test", NavUser(s))
        End Using
        ' A link that opens the own mailbox is refused once; the next overview shows no warning.
        Using s As New WebSession(_site.BaseUrl)
            s.Get("logon.aspx?om=admin")
            s.SetField("txtLogin", "admin")
            s.Click("btnLogin")
            Assert.Contains("select yourself", s.Html)
            s.Get("default.aspx")
            Assert.DoesNotContain("select yourself", s.Html)
        End Using
    End Sub

    <Fact>
    Public Sub WorkLifeBalanceFolderMovesAndRuleAsExchangeThenHoldsThem()
        Using s As WebSession = _site.SignIn("ben")
            s.Click("btnNew")
            ' OofAction2's bnWLBView shows only with the WLB option on; the page needs the started absence.
            s.Get("OofWLB.aspx")
            Assert.EndsWith("/OofWLB.aspx", s.Url.AbsolutePath)


            s.Click("bnWLBCreateFolder")
            Dim mb As XDocument = Mailbox("ben@galnetix.test")
            Dim folder As XElement = WlbFolder(mb)
            Assert.Equal(WellKnownFolder(mb, "msgfolderroot").Attribute("id").Value, folder.Attribute("parent").Value)
            Dim folderId As String = folder.Attribute("id").Value
            s.Click("bnWLBHideFolder")
            Assert.Equal("true", WlbFolder(Mailbox("ben@galnetix.test")).Attribute("hidden").Value)
            s.Click("bnWLBShowFolder")
            Assert.Equal("false", WlbFolder(Mailbox("ben@galnetix.test")).Attribute("hidden").Value)

            ' A mail in ben's inbox, as the server would hold it.
            mb = Mailbox("ben@galnetix.test")
            Dim subject As String = "held " & Guid.NewGuid().ToString("N")
            mb.Root.Element("items").Add(New XElement("item",
                New XAttribute("id", "AAMk62656e4067616c6e657469782e74657374." & Guid.NewGuid().ToString("N")),
                New XAttribute("changeKey", "CQ1"), New XAttribute("folder", WellKnownFolder(mb, "inbox").Attribute("id").Value),
                New XAttribute("type", "Message"), New XElement("p", New XAttribute("n", "Subject"), subject)))
            mb.Save(Path.Combine(_site.Store, "mailboxes", "ben@galnetix.test.xml"))
            Dim folderOfMail = Function() Mailbox("ben@galnetix.test").Root.Element("items").Elements("item").
                First(Function(i) i.Elements("p").Any(Function(p) p.Value = subject)).Attribute("folder").Value
            s.Click("bnWLBMoveToWLB")
            Assert.Equal(folderId, folderOfMail())
            s.Click("bnWLBGetState")
            Assert.NotEqual("Items in Folder: 0", Text(s, "lblItemsInFolder"))
            s.Click("bnWLBMoveToInbox")
            Assert.Equal(WellKnownFolder(Mailbox("ben@galnetix.test"), "inbox").Attribute("id").Value, folderOfMail())

            s.Click("bnWLBCreateRule")
            Assert.Equal("True", Text(s, "lblWLBInfo"))
            Dim rule As XElement = Mailbox("ben@galnetix.test").Root.Element("rules").Elements("rule").Single()
            Assert.Equal({"CI-Work-Life-Balance - ben@galnetix.test", folderId}, {rule.Attribute("name").Value, rule.Element("actions").Element("moveToFolder").Value})
            s.Click("bnWLBGetRule")
            Assert.Equal("CI-Work-Life-Balance - ben@galnetix.test", Text(s, "lblWLBInfo"))
            s.Click("bnWLBGetState")
            Assert.Equal({"CI-Work-Life-Balance - ben@galnetix.test", "Priority: 1"}, {Text(s, "lblWLBInfo"), Text(s, "lblPriority")})
            ' With the rule the dates open; an end date moved before the start goes back to the start.
            Dim start As String = Today.AddDays(10).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
            s.SetField("jsccWLBStartDate", start)
            s.PostBack("jsccWLBStartDate")
            s.SetField("jsccWLBEndDate", Today.AddDays(5).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture))
            s.PostBack("jsccWLBEndDate")
            Assert.Equal(start, s.Fields.First(Function(f) f.Key.EndsWith("$jsccWLBEndDate")).Value)
            s.Click("bnWLBDeleteRule")
            Assert.Equal("True", Text(s, "lblWLBInfo"))
            Assert.Empty(Mailbox("ben@galnetix.test").Root.Element("rules").Elements("rule"))

            s.Click("bnWLBDeleteFolder")
            Assert.Equal("Folder deleted", Text(s, "lblWLBInfo"))
            Assert.Null(WlbFolder(Mailbox("ben@galnetix.test")))
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionAndCancelGoesToTheStartPage()
        Using s As WebSession = _site.SignIn("anna")
            s.Get("About.aspx")
            Assert.Contains("Local Version: 6.0.78", s.Html)
            s.Click("btnCancel")
            Assert.Equal("/", s.Url.AbsolutePath)
            Assert.Contains("In Office", s.Html)
        End Using
    End Sub

    <Fact>
    Public Sub FeedbackFormSendsAMailWithTheUsersText()
        Dim text As String = "Feedback " & Guid.NewGuid().ToString("N")
        Using s As WebSession = _site.SignIn("carla")
            s.SetField("FeedbackSubjectTextbox", "Test")
            s.SetField("FeedbackMessageTextbox", text)
            s.Click("FeedbackSendButton")
            Assert.Contains("Feedback was sent", s.Html, StringComparison.OrdinalIgnoreCase)
        End Using
        Dim mail As String = Directory.GetFiles("/tmp/galnetix-mail", "*.eml").Select(Function(f) File.ReadAllText(f)).FirstOrDefault(Function(m) m.Contains(text))
        Assert.NotNull(mail)
        Assert.Contains("carla@galnetix.test", mail)
        Assert.Contains("feedback@galnetix.test", mail)
    End Sub

    ' The site marks its cookie Secure; over this test's plain http it comes back only when handed
    ' back as a browser over https would.
    Private Shared Sub ReturnLanguageCookie(s As WebSession)
        Dim c As Cookie = s.Cookies.GetCookies(New Uri("https://" & s.Url.Host & "/"))("Cookie_Value")
        If c IsNot Nothing Then s.Cookies.Add(New Cookie(c.Name, c.Value, "/", s.Url.Host))
    End Sub

    <Fact>
    Public Sub LanguageSwitchSetsTheCookieAndTheTexts()
        Using s As WebSession = _site.SignIn("anna")
            ReturnLanguageCookie(s)
            s.SetField("RadCbLang", "de")
            s.PostBack("RadCbLang")
            Assert.Equal("userLang=de", s.Cookies.GetCookies(New Uri("https://" & s.Url.Host & "/"))("Cookie_Value").Value)
            ReturnLanguageCookie(s)
            s.Get("default.aspx")
            Assert.Contains("Abmelden", s.Html)
            ReturnLanguageCookie(s)
            s.SetField("RadCbLang", "en")
            s.PostBack("RadCbLang")
            ReturnLanguageCookie(s)
            s.Get("default.aspx")
            Assert.Contains("Sign out", s.Html)
        End Using
    End Sub

#Region "Rules"

    ' Period in W. Europe time (the fallback of an empty zone) from/to the given offsets of now.
    Private Shared Function Period(fromHours As Double, toHours As Double, Optional switchHours As Double = -48) As UserPropertiesInfo
        Dim nowWE As DateTime = TimeZoneInfo.ConvertTimeBySystemTimeZoneId(DateTime.UtcNow, "W. Europe Standard Time")
        Dim f As DateTime = nowWE.AddHours(fromHours), t As DateTime = nowWE.AddHours(toHours)
        Return New UserPropertiesInfo With {.UserTimezone = "", .From = f.Date, .To = t.Date,
            .TFrom = f.ToString("H:mm"), .TTo = t.ToString("H:mm"), .Switchfrom = nowWE.AddHours(switchHours)}
    End Function

    <Fact>
    Public Sub InTimeChecksTakeTimesSwitchTimeAndWholeLastDay()
        ' As on the site, the service mailbox's start fetches the server's time zones.
        _site.UseSession(_site.Store).cWS.InitServiceMailbox()
        Try
            Assert.True(clsCheckAppointment.CheckIf_Appointment_IsInTime_WithDateTime(Period(-1, 1), Now, False))
            Assert.False(clsCheckAppointment.CheckIf_Appointment_IsInTime_WithDateTime(Period(1, 2), Now, False))
            Assert.False(clsCheckAppointment.CheckIf_Appointment_IsInTime_WithDateTime(Period(-2, -1), Now, False))
            ' Switched on later than the start: not yet in time before the switch time.
            Assert.False(clsCheckAppointment.CheckIf_Appointment_IsInTime_WithDateTime(Period(-2, 2, 1), Now, True))
            Assert.True(clsCheckAppointment.CheckIf_Appointment_IsInTime_WithDateTime(Period(-2, 2, -1), Now, True))
            ' An out-of-office period without an end time lasts to the end of its last day.
            Dim allDay As UserPropertiesInfo = Period(-1, 1)
            allDay.To = allDay.From : allDay.TFrom = "" : allDay.TTo = "" : allDay.OutOfOffice = True
            Assert.True(clsCheckAppointment.CheckIf_Appointment_IsInTime_WithDateTime(allDay, Now, False))
        Finally
            SiteFixture.EndSession()
        End Try
    End Sub

    ' Default working week Monday to Friday: a landing day off it moves on in the shift's direction.
    <Theory>
    <InlineData("2026-12-16", 2, "2026-12-18")>
    <InlineData("2026-12-18", 1, "2026-12-21")>
    <InlineData("2026-12-21", -1, "2026-12-18")>
    <InlineData("2026-12-20", 0, "2026-12-21")>
    Public Sub AddWorkingDaysSkipsTheWeekend(start As String, shift As Integer, expected As String)
        ' modBase is a Friend module of the site.
        Dim addWorkingDays = GetType(CloudSettings).Assembly.GetType("galnetix.modBase").GetMethod("AddWorkingDays")
        Assert.Equal(Date.Parse(expected), addWorkingDays.Invoke(Nothing, {Date.Parse(start), shift}))
    End Sub

#End Region

End Class
