Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Public Class FlashMessage
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Nothing happens on load. Message and type are held in Session by BasePage.SetFlash.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    End Sub

    Protected WithEvents lblFlash As Label

    ''' <summary>
    ''' Shows the stored message once, after the page's events may have set it, then removes it.
    ''' </summary>
    Private Sub FlashMessage_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        If Not Visible OrElse Session("flashmessage") Is Nothing Then Return
        lblFlash.Text = HttpUtility.HtmlEncode(CStr(Session("flashmessage")))
        lblFlash.CssClass = "flash-" & CStr(Session("flashtype"))
        Session.Remove("flashmessage")
    End Sub

End Class
