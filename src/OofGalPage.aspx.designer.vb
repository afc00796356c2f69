Option Strict On
Option Explicit On


Partial Public Class OofGalPage

    '''<summary>
    '''myPanel Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents myPanel As Global.Telerik.Web.UI.RadAjaxPanel

    '''<summary>
    '''lblInfo Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblInfo As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''hlBack Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents hlBack As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''ltActionHeader Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents ltActionHeader As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''pnlWarning Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents pnlWarning As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblWarning Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblWarning As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''btnClose Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnClose As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''pnlGlobalAdressList Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents pnlGlobalAdressList As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblMe Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblMe As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''tbSearchFor Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents tbSearchFor As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''btnSearch Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnSearch As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''numMaxResults Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents numMaxResults As Global.Telerik.Web.UI.RadNumericTextBox

    '''<summary>
    '''lblSearchInfo Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblSearchInfo As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''RadLabel1 Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadLabel1 As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''btnAccept1 Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnAccept1 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''btnCancelSelection1 Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnCancelSelection1 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''RadLabel2 Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadLabel2 As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''RadButton1 Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadButton1 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''gvGalUser Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents gvGalUser As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''RadAjaxLoadingPanel1 Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaft in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadAjaxLoadingPanel1 As Global.Telerik.Web.UI.RadAjaxLoadingPanel
End Class
