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

End Class
