Imports System.Text.RegularExpressions

''' <summary>
''' Jobs that join the cloud portal stand-in (stubs/CloudPortal, customers.json): Connect
''' and Change on OofConfig.aspx, the licence state on its load, cloud mode with OAuth, and the user
''' look-up that falls back to the portal. Tests that save leave the portal disconnected again.
''' </summary>
<Collection("site")>
Public Class PortalTests

    Private Const WebCode As String = "GX-4711-TEST"
    Private Const CustomerId As String = "C100042"
    Private ReadOnly _site As SiteFixture

    Public Sub New(site As SiteFixture)
        _site = site
    End Sub

    Private Shared Function Verified(s As WebSession) As Boolean
        Return Regex.IsMatch(s.Html, "id=""[^""]*_cbIsCIPVerified_input""[^>]*\schecked")
    End Function

    ''' <summary>The value of an editable field, Nothing when the field is disabled.</summary>
    Private Shared Function Field(s As WebSession, id As String) As String
        Return s.Fields.Where(Function(f) f.Key.EndsWith("$" & id)).Select(Function(f) f.Value).FirstOrDefault()
    End Function

    Private Shared Sub ConnectAndSave(s As WebSession, cloudOAuth As Boolean)
        s.Get("OofConfig.aspx")
        s.SetField("tbCustomerID", CustomerId)
        s.SetField("tbWebCode", WebCode)
        s.Click("btConnectPortal")
        s.Check("cbCloudMode", cloudOAuth)
        s.Check("cbUseOauth", cloudOAuth)
        s.Click("bnSave")
    End Sub

    ''' <summary>Change (unverified), cloud mode off, Save; then the settings file as it was.</summary>
    Private Sub Disconnect(s As WebSession, settings As Byte())
        s.Get("OofConfig.aspx")
        If Verified(s) Then s.Click("btChangePortal")
        s.Check("cbCloudMode", False)
        s.Click("bnSave")
        File.WriteAllBytes(Path.Combine(_site.Root, "src", "App_Data", "galveno-oof.xml"), settings)
    End Sub

    Private Function ReadSettingsFile() As Byte()
        Return File.ReadAllBytes(Path.Combine(_site.Root, "src", "App_Data", "galveno-oof.xml"))
    End Function

    <Fact>
    Public Sub ConnectVerifiesOnlyTheRightWebCodeAndLocksTheFieldsChangeUnlocksThem()
        Using s As WebSession = _site.SignIn("admin")
            s.Get("OofConfig.aspx")
            s.SetField("tbCustomerID", CustomerId)
            s.SetField("tbWebCode", "WRONG-CODE")
            s.Click("btConnectPortal")
            Assert.False(Verified(s))
            Assert.Equal("WRONG-CODE", Field(s, "tbWebCode"))

            s.SetField("tbWebCode", WebCode)
            s.Click("btConnectPortal")
            Assert.True(Verified(s))
            Assert.Null(Field(s, "tbWebCode"))
            Assert.Null(Field(s, "tbCustomerID"))

            s.Click("btChangePortal")
            Assert.False(Verified(s))
            Assert.Equal("", Field(s, "tbWebCode"))
            Assert.Equal(CustomerId, Field(s, "tbCustomerID"))
        End Using
    End Sub

    ' The site's log lines of this visitor's session (the log tags each line with the session id).
    Private Function SessionLog(s As WebSession) As String
        Dim id As String = s.Cookies.GetCookies(_site.BaseUrl)("ASP.NET_SessionId").Value
        Dim file As String = Directory.GetFiles(Path.Combine(_site.Root, "src", "logs"), "*_ci-oof-web.log").OrderBy(Function(f) IO.File.GetLastWriteTimeUtc(f)).Last()
        Using r As New StreamReader(New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete))
            Return String.Join(vbLf, r.ReadToEnd().Split(ChrW(10)).Where(Function(l) l.Contains(id)))
        End Using
    End Function

    ' Options load asks for the licence with the saved web code: a wrong code is refused (logged,
    ' as the page shows nothing of it); the stand-in never licenses the right one, so the page keeps
    ' the registration panel editable and its own name.
    <Fact>
    Public Sub OptionsAskForTheLicenceWithTheSavedWebCodeAndShowTheRefusal()
        Const refused As String = "CheckSerial ERROR in Responce: Wrong web code, customer or password."
        Dim before As Byte() = ReadSettingsFile()
        Using s As WebSession = _site.SignIn("admin")
            Try
                s.Get("OofConfig.aspx")
                s.SetField("tbCustomerID", CustomerId)
                s.SetField("tbWebCode", "WRONG-CODE")
                s.Click("bnSave")
                s.Get("OofConfig.aspx")
                Dim deadline As DateTime = DateTime.UtcNow.AddSeconds(10)
                Do Until SessionLog(s).Contains(refused) OrElse DateTime.UtcNow > deadline
                    Threading.Thread.Sleep(200)
                Loop
                Assert.Contains(refused, SessionLog(s))

                ConnectAndSave(s, False)
                Dim refusals As Integer = Regex.Matches(SessionLog(s), Regex.Escape(refused)).Count
                s.Get("OofConfig.aspx")
                Assert.Equal(WebCode, Field(s, "tbWebCode"))
                Assert.NotNull(Field(s, "TextBoxName"))
                Assert.NotEqual("CI-Cloud-Portal Abonnement", Field(s, "TextBoxName"))
                Threading.Thread.Sleep(1000)
                Assert.Equal(refusals, Regex.Matches(SessionLog(s), Regex.Escape(refused)).Count)
            Finally
                Disconnect(s, before)
            End Try
        End Using
    End Sub

    ' InitServiceMailbox throws ("Error in prepare OAUTH") when the token or the customer's endpoint
    ' cannot be had, and the sign-in needs the service mailbox.
    <Fact>
    Public Sub CloudModeWithOAuthOpensTheServiceMailboxWithThePortalToken()
        Dim before As Byte() = ReadSettingsFile()
        Using s As WebSession = _site.SignIn("admin")
            Try
                ConnectAndSave(s, True)
                Using a As WebSession = _site.SignIn("anna")
                    Assert.EndsWith("/default.aspx", a.Url.AbsolutePath)
                    Assert.Contains("anna@galnetix.test", a.Html)
                    Assert.Contains("In Office", a.Html)
                End Using
            Finally
                Disconnect(s, before)
            End Try
        End Using
    End Sub

    ' clara.wolke is a user of the portal's customer, not of Exchange.
    <Fact>
    Public Sub SignInFallsBackToThePortalUserOnlyWhileVerified()
        Dim before As Byte() = ReadSettingsFile()
        Using s As WebSession = _site.SignIn("admin")
            Try
                ConnectAndSave(s, False)
                Using c As WebSession = _site.SignIn("clara.wolke@defaultdomain.com")
                    Assert.EndsWith("/default.aspx", c.Url.AbsolutePath)
                    Assert.Contains("clara.wolke@defaultdomain.com", c.Html)
                End Using
            Finally
                Disconnect(s, before)
            End Try
        End Using
        Using c As WebSession = _site.SignIn("clara.wolke@defaultdomain.com")
            Assert.EndsWith("/logon.aspx", c.Url.AbsolutePath)
            Assert.Contains("User not found.", c.Html)
        End Using
    End Sub

End Class
