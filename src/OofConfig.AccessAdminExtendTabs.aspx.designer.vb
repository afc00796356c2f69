Option Strict On
Option Explicit On


Partial Public Class OofConfigPage

    '''<summary>
    '''chkAllowRecurrenceApps Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents chkAllowRecurrenceApps As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''RadPageView3 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadPageView3 As Global.Telerik.Web.UI.RadPageView

    '''<summary>
    '''lblAccess Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblAccess As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlHeaderAccess Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents pnlHeaderAccess As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''chkAllowEMail Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents chkAllowEMail As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''chkAllowCalendar Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents chkAllowCalendar As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''chkAllowTask Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents chkAllowTask As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''lbltxtGroup Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lbltxtGroup As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''txtGroup Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtGroup As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblhlptxtGroup Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblhlptxtGroup As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lbltxtHideCategoryMail Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lbltxtHideCategoryMail As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''txtHideCategoryMail Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtHideCategoryMail As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblhlptxtHideCategoryMail Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblhlptxtHideCategoryMail As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''chkAllowDelegate Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents chkAllowDelegate As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''lbltxtGroupDelegate Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lbltxtGroupDelegate As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''txtGroupDelegate Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtGroupDelegate As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblhlptxtGroupDelegate Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblhlptxtGroupDelegate As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lbltxtDelegateConfig Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lbltxtDelegateConfig As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''txtDelegateConfig Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtDelegateConfig As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''chkSendDelegateReport Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents chkSendDelegateReport As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''cbWLBActive Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cbWLBActive As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''cbWLBAllowPrivate Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cbWLBAllowPrivate As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''lblWLBGroup Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblWLBGroup As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''tbWLBGroup Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents tbWLBGroup As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblhlptbWLBGroup Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblhlptbWLBGroup As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''RadPageView4 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadPageView4 As Global.Telerik.Web.UI.RadPageView

    '''<summary>
    '''lblAdministrator Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblAdministrator As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlHeaderAdministrator Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents pnlHeaderAdministrator As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblAdminpass Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblAdminpass As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''txtAdminpass Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtAdminpass As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblName Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblName As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''txtName Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtName As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblEMail Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblEMail As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''txtEMail Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtEMail As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''chkSubjectFromList Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents chkSubjectFromList As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''bnSubjectList Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents bnSubjectList As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''cbLng Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cbLng As Global.Telerik.Web.UI.RadComboBox

    '''<summary>
    '''chkSaveOOFState Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents chkSaveOOFState As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''chkAllowTimelineforEveryone Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents chkAllowTimelineforEveryone As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''cbHideUserPreview Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cbHideUserPreview As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''cbUpdateCheckAuto Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cbUpdateCheckAuto As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''lblMoreDomains Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblMoreDomains As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''tbMoreDomains Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents tbMoreDomains As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lbltxtTemplateDir Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lbltxtTemplateDir As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''txtTemplateDir Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtTemplateDir As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lbltxtShutdown Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lbltxtShutdown As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''txtShutdown Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtShutdown As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblLogLevel Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblLogLevel As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''cboLoglevel Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cboLoglevel As Global.Telerik.Web.UI.RadDropDownList

    '''<summary>
    '''RadPageView5 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadPageView5 As Global.Telerik.Web.UI.RadPageView

    '''<summary>
    '''lblExtend Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblExtend As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlHeaderExtend Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents pnlHeaderExtend As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''gbGlobalSettings Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents gbGlobalSettings As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''chkForwardADOnly Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designer-Feld.
    '''Zum Modifizieren die Eigenschaftendeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents chkForwardADOnly As Global.Telerik.Web.UI.RadCheckBox
End Class
