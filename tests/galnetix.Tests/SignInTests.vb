Imports System.Net

''' <summary>Sign-in on logon.aspx, the start of every visit.</summary>
<Collection("site")>
Public Class SignInTests

    ''' <summary>
    ''' One site, started by the fixture, is shared by every test in the "site" collection, so any
    ''' file a test changes must be put back before the test ends.
    ''' </summary>
    Private ReadOnly _site As SiteFixture

    Public Sub New(site As SiteFixture)
        _site = site
    End Sub

    <Fact>
    Public Sub UnknownLoginStaysOnLogonThenAnnaReachesHerOverview()
        ' A new session has no cookies, so it starts out signed out.
        Using s As New WebSession(_site.BaseUrl)
            Assert.Equal(HttpStatusCode.OK, s.Get("logon.aspx"))

            s.SetField("txtLogin", "nobody")
            Assert.Equal(HttpStatusCode.OK, s.Click("btnLogin"))
            ' Click follows redirects, so still being on logon.aspx shows that the unknown login
            ' was rejected.
            Assert.EndsWith("/logon.aspx", s.Url.AbsolutePath)
            Assert.Contains("User not found.", s.Html)

            ' Each answer re-reads the form, so this sets the login field of the page just
            ' returned.
            s.SetField("txtLogin", "anna")
            Assert.Equal(HttpStatusCode.OK, s.Click("btnLogin"))
            Assert.EndsWith("/default.aspx", s.Url.AbsolutePath)
            ' The master's top navigation names the signed-in user; the overview offers "In Office".
            Assert.Contains("anna@galnetix.test", s.Html)
            Assert.Contains("In Office", s.Html)
        End Using
    End Sub

    <Fact>
    Public Sub SignOutEndsTheSessionSoTheOverviewSendsToLogon()
        Using s As WebSession = _site.SignIn("anna")
            Assert.EndsWith("/default.aspx", s.Url.AbsolutePath)
            ' Takes the href of the link whose text is "Sign out". HtmlDecode turns an encoded
            ' &amp; back into the plain URL.
            Dim signOut As String = Text.RegularExpressions.Regex.Match(s.Html, "href=""([^""]*)""[^>]*>Sign out<").Groups(1).Value
            s.Get(Net.WebUtility.HtmlDecode(signOut))
            Assert.EndsWith("/logon.aspx", s.Url.AbsolutePath)
            ' The same cookies are sent again. After sign-out they no longer open the overview.
            s.Get("default.aspx")
            Assert.EndsWith("/logon.aspx", s.Url.AbsolutePath)
        End Using
    End Sub

    <Fact>
    Public Sub ServiceTestPageOpensOnlyForASignedInUser()
        Using s As New WebSession(_site.BaseUrl)
            s.Get("OofService.aspx")
            Assert.EndsWith("/logon.aspx", s.Url.AbsolutePath)
            ' The same cookies carry the sign-in into the next request to OofService.aspx.
            s.SetField("txtLogin", "ben")
            s.Click("btnLogin")
            Assert.Equal(HttpStatusCode.OK, s.Get("OofService.aspx"))
            Assert.EndsWith("/OofService.aspx", s.Url.AbsolutePath)
            Assert.Contains("Test processor", s.Html)
        End Using
    End Sub

    <Fact>
    Public Sub AccessDeniedLeadsToTheErrorPageWhichStoresTheNewPassword()
        Dim directoryFile As String = Path.Combine(_site.Store, "directory.xml")
        Dim settingsFile As String = Path.Combine(_site.Root, "src", "App_Data", "galveno-oof.xml")
        Dim directoryBefore As String = File.ReadAllText(directoryFile)
        ' Saved as bytes so that the Finally block can write back the exact original.
        Dim settingsBefore As Byte() = File.ReadAllBytes(settingsFile)
        Try
            ' After this change, directory.xml no longer agrees with the password the site holds,
            ' which makes signing in fail with access denied.
            File.WriteAllText(directoryFile, directoryBefore.Replace("<password>Service1!</password>", "<password>Changed1!</password>"))
            Using s As New WebSession(_site.BaseUrl)
                s.Get("logon.aspx")
                s.SetField("txtLogin", "anna")
                s.Click("btnLogin")
                Assert.EndsWith("/errorpage.aspx", s.Url.AbsolutePath)
                Assert.Contains("Please type in password for mailbox and save", s.Html)

                s.SetField("txtPwd", "Changed1!")
                s.Click("btnSave")
                Assert.EndsWith("/logon.aspx", s.Url.AbsolutePath)
            End Using
            Dim stored As clsTorriLorSettings = clsOoFXML.XMLReaderOof(settingsFile)
            ' The stored value only equals the typed password after it passes through
            ' PassWord_EnCrypt.
            Assert.Equal("Changed1!", New CryptEncrypt().PassWord_EnCrypt(stored.INI_CloudServerPass))
        Finally
            ' Runs even when an assertion fails, so later tests see the original files.
            File.WriteAllText(directoryFile, directoryBefore)
            File.WriteAllBytes(settingsFile, settingsBefore)
        End Try
    End Sub

End Class
