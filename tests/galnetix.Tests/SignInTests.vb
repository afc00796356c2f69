Imports System.Net

''' <summary>Sign-in on logon.aspx, the start of every visit (issue 6).</summary>
<Collection("site")>
Public Class SignInTests

    Private ReadOnly _site As SiteFixture

    Public Sub New(site As SiteFixture)
        _site = site
    End Sub

    <Fact>
    Public Sub UnknownLoginStaysOnLogonThenAnnaReachesHerOverview()
        Using s As New WebSession(_site.BaseUrl)
            Assert.Equal(HttpStatusCode.OK, s.Get("logon.aspx"))

            s.SetField("txtLogin", "nobody")
            Assert.Equal(HttpStatusCode.OK, s.Click("btnLogin"))
            Assert.EndsWith("/logon.aspx", s.Url.AbsolutePath)
            Assert.Contains("User not found.", s.Html)

            s.SetField("txtLogin", "anna")
            Assert.Equal(HttpStatusCode.OK, s.Click("btnLogin"))
            Assert.EndsWith("/default.aspx", s.Url.AbsolutePath)
            ' The master's top navigation names the signed-in user; the overview offers "In Office".
            Assert.Contains("anna@galnetix.test", s.Html)
            Assert.Contains("In Office", s.Html)
        End Using
    End Sub

End Class
