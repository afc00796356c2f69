Option Strict On
Option Explicit On


Partial Public Class OofServicePage

    '''<summary>
    '''myPanel Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''</remarks>
    Protected WithEvents myPanel As Global.Telerik.Web.UI.RadAjaxPanel

    '''<summary>
    '''RadSplitter Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''</remarks>
    Protected WithEvents RadSplitter As Global.Telerik.Web.UI.RadSplitter

    '''<summary>
    '''RadPane3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''</remarks>
    Protected WithEvents RadPane3 As Global.Telerik.Web.UI.RadPane

    '''<summary>
    '''hlBack Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''</remarks>
    Protected WithEvents hlBack As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''bnTest Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''</remarks>
    Protected WithEvents bnTest As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''bnTestArchive Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''</remarks>
    Protected WithEvents bnTestArchive As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''bnTestProcessor Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''</remarks>
    Protected WithEvents bnTestProcessor As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''RadSplitBar1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''</remarks>
    Protected WithEvents RadSplitBar1 As Global.Telerik.Web.UI.RadSplitBar

    '''<summary>
    '''RadPane1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''</remarks>
    Protected WithEvents RadPane1 As Global.Telerik.Web.UI.RadPane

    '''<summary>
    '''pnlWarning Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''</remarks>
    Protected WithEvents pnlWarning As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblWarning Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''</remarks>
    Protected WithEvents lblWarning As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''btnClose Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''</remarks>
    Protected WithEvents btnClose As Global.Telerik.Web.UI.RadButton

End Class
