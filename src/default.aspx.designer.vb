Option Strict On
Option Explicit On


Partial Public Class DefaultPage
	
	'''<summary>
	'''RadCodeBlock1 Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents RadCodeBlock1 As Global.Telerik.Web.UI.RadCodeBlock
	
	'''<summary>
	'''RadAjaxManger1 Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents RadAjaxManger1 As Global.Telerik.Web.UI.RadAjaxManager
	
	'''<summary>
	'''RadAjaxLoadingPanel1 Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents RadAjaxLoadingPanel1 As Global.Telerik.Web.UI.RadAjaxLoadingPanel
	
	'''<summary>
	'''pnlInfoSetOnly Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents pnlInfoSetOnly As Global.System.Web.UI.WebControls.Panel
	
	'''<summary>
	'''literalInfoSetOnly Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents literalInfoSetOnly As Global.System.Web.UI.WebControls.Literal
	
	'''<summary>
	'''bnCloseSetOnlyInfo Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents bnCloseSetOnlyInfo As Global.Telerik.Web.UI.RadButton
	
	'''<summary>
	'''pnlOofState Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents pnlOofState As Global.System.Web.UI.WebControls.Panel
	
	'''<summary>
	'''lblTodayDay Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents lblTodayDay As Global.Telerik.Web.UI.RadLabel
	
	'''<summary>
	'''lblTodayDate Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents lblTodayDate As Global.Telerik.Web.UI.RadLabel
	
	'''<summary>
	'''lblTodayTime Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents lblTodayTime As Global.Telerik.Web.UI.RadLabel
	
	'''<summary>
	'''lblTodayTimeUTC Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents lblTodayTimeUTC As Global.Telerik.Web.UI.RadLabel
	
	'''<summary>
	'''lblTodayWeekday Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents lblTodayWeekday As Global.Telerik.Web.UI.RadLabel
	
	'''<summary>
	'''rbOoFDisabled Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents rbOoFDisabled As Global.Telerik.Web.UI.RadButton
	
	'''<summary>
	'''rbOoFEnabled Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents rbOoFEnabled As Global.Telerik.Web.UI.RadButton
	
	'''<summary>
	'''pnlScheduled Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents pnlScheduled As Global.System.Web.UI.WebControls.Panel
	
	'''<summary>
	'''cbScheduled Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents cbScheduled As Global.Telerik.Web.UI.RadCheckBox
	
	'''<summary>
	'''pnlDateTime Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents pnlDateTime As Global.System.Web.UI.WebControls.Panel
	
	'''<summary>
	'''lblFrom Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents lblFrom As Global.Telerik.Web.UI.RadLabel
	
	'''<summary>
	'''tbStartDate Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents tbStartDate As Global.Telerik.Web.UI.RadTextBox
	
	'''<summary>
	'''lblTo Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents lblTo As Global.Telerik.Web.UI.RadLabel
	
	'''<summary>
	'''tbEndDate Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents tbEndDate As Global.Telerik.Web.UI.RadTextBox
	
	'''<summary>
	'''pnlForward Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents pnlForward As Global.System.Web.UI.WebControls.Panel
	
	'''<summary>
	'''lblForward Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents lblForward As Global.Telerik.Web.UI.RadLabel
	
	'''<summary>
	'''lblForwardInfo Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents lblForwardInfo As Global.Telerik.Web.UI.RadLabel
	
	'''<summary>
	'''pnlUserButtons Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents pnlUserButtons As Global.System.Web.UI.WebControls.Panel
	
	'''<summary>
	'''btnDetails Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents btnDetails As Global.Telerik.Web.UI.RadButton
	
	'''<summary>
	'''btnDeactivate Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents btnDeactivate As Global.Telerik.Web.UI.RadButton
	
	'''<summary>
	'''rbBackToMe Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents rbBackToMe As Global.Telerik.Web.UI.RadButton
	
	'''<summary>
	'''pnlWarning Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents pnlWarning As Global.System.Web.UI.WebControls.Panel
	
	'''<summary>
	'''literalWarning Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents literalWarning As Global.System.Web.UI.WebControls.Literal
	
	'''<summary>
	'''btnClose Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents btnClose As Global.Telerik.Web.UI.RadButton
	
	'''<summary>
	'''pnlQuestion Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents pnlQuestion As Global.System.Web.UI.WebControls.Panel
	
	'''<summary>
	'''literalQuestion Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents literalQuestion As Global.System.Web.UI.WebControls.Literal
	
	'''<summary>
	'''btnYes Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents btnYes As Global.Telerik.Web.UI.RadButton
	
	'''<summary>
	'''btnNo Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents btnNo As Global.Telerik.Web.UI.RadButton
	
	'''<summary>
	'''pnlMainButtons Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents pnlMainButtons As Global.System.Web.UI.WebControls.Panel
	
	'''<summary>
	'''rbAdmin Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents rbAdmin As Global.Telerik.Web.UI.RadButton
	
	'''<summary>
	'''rbUser Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents rbUser As Global.Telerik.Web.UI.RadButton
	
	'''<summary>
	'''btnNew Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents btnNew As Global.Telerik.Web.UI.RadButton
	
	'''<summary>
	'''btnNewSerie Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents btnNewSerie As Global.Telerik.Web.UI.RadButton
	
	'''<summary>
	'''lblTimezone1 Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents lblTimezone1 As Global.Telerik.Web.UI.RadLabel
	
	'''<summary>
	'''CTZComboBox Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents CTZComboBox As Global.Telerik.Web.UI.RadComboBox
	
	'''<summary>
	'''gvAppointments Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents gvAppointments As Global.Telerik.Web.UI.RadGrid
	
	'''<summary>
	'''ContextMenu Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generierte Eigenschaft.
	'''Zum Ändern verschieben Sie die Deklaration der Eigenschaft aus der Designerdatei in die Code-Behind-Datei.
	'''</remarks>
	Protected WithEvents ContextMenu As Global.Telerik.Web.UI.RadContextMenu
End Class
