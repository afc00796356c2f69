Option Strict On
Option Explicit On


Partial Public Class DashboardPage

    '''<summary>
    '''RadAjaxManger-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadAjaxManger As Telerik.Web.UI.RadAjaxManager

    '''<summary>
    '''RadAjaxLoadingPanel1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadAjaxLoadingPanel1 As Telerik.Web.UI.RadAjaxLoadingPanel

    '''<summary>
    '''lblTodayDay-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblTodayDay As Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblTodayDate-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblTodayDate As Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblTodayTime-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblTodayTime As Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblTodayTimeUTC-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblTodayTimeUTC As Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblTodayWeekday-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblTodayWeekday As Telerik.Web.UI.RadLabel

    '''<summary>
    '''pnlQuestion-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents pnlQuestion As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblQuestion-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblQuestion As Telerik.Web.UI.RadLabel

    '''<summary>
    '''btnYes-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnYes As Telerik.Web.UI.RadButton

    '''<summary>
    '''btnNo-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnNo As Telerik.Web.UI.RadButton

    '''<summary>
    '''pnlWarning-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents pnlWarning As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''literalWarning-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents literalWarning As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''btnClose-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnClose As Telerik.Web.UI.RadButton

    '''<summary>
    '''lblTimezone1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblTimezone1 As Telerik.Web.UI.RadLabel

    '''<summary>
    '''CTZComboBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents CTZComboBox As Telerik.Web.UI.RadComboBox

    '''<summary>
    '''gvAppointments-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents gvAppointments As Telerik.Web.UI.RadGrid
End Class
