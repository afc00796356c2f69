Option Strict On
Option Explicit On

Imports System.Web.UI.WebControls


Partial Public Class OofConfigPage
    Inherits BasePage

    '''<summary>
    '''rbExchange2010 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rbExchange2010 As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''cbUseSSL2010 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbUseSSL2010 As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''colServiceMailbox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents colServiceMailbox As Global.Telerik.Web.UI.LayoutColumn

    '''<summary>
    '''gbServiceMailbox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gbServiceMailbox As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lbltbEWSMail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbltbEWSMail As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''tbEWSMail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbEWSMail As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblhlptbEWSMail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblhlptbEWSMail As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lbltbEWSServerUrl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbltbEWSServerUrl As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''tbEWSServerUrl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbEWSServerUrl As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblInfoEWSServerUrl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblInfoEWSServerUrl As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''colCmdLet control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents colCmdLet As Global.Telerik.Web.UI.LayoutColumn

    '''<summary>
    '''gbCMDLet control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gbCMDLet As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''tbCMDLET control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbCMDLET As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''RadPageView2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RadPageView2 As Global.Telerik.Web.UI.RadPageView

    '''<summary>
    '''pnlCalendar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlCalendar As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlHeaderCalendar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlHeaderCalendar As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblWeekstart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblWeekstart As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''cboWeekstart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboWeekstart As Global.Telerik.Web.UI.RadDropDownList

    '''<summary>
    '''lblWorkingday control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblWorkingday As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''tbWorkingdays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbWorkingdays As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblDaydifference control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDaydifference As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''tbDaydifference control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbDaydifference As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''chkSetOnly control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkSetOnly As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''chkAllowScheduledDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkAllowScheduledDate As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''chkAllowTemplateInDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkAllowTemplateInDate As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''lbltxtGroupTemplates control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbltxtGroupTemplates As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''txtGroupTemplates control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtGroupTemplates As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblhlptxtGroupTemplates control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblhlptxtGroupTemplates As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''chkShowCalendarOptions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkShowCalendarOptions As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''chkSetLocal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkSetLocal As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''chkSetPublic control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkSetPublic As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''lbltxtPublic control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbltxtPublic As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''txtPublic control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPublic As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''chkPublicFolderIsRessource control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkPublicFolderIsRessource As Global.Telerik.Web.UI.RadCheckBox

    '''<summary>
    '''lbltxtPublicArt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbltxtPublicArt As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''txtPublicArt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPublicArt As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lbltxtDFStr control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbltxtDFStr As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''txtDFStr control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtDFStr As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''lblhlptxtDFStr control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblhlptxtDFStr As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblReCreate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblReCreate As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''bnStartRecreate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents bnStartRecreate As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''lblMaxAppLength control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMaxAppLength As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''iudDuration control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents iudDuration As Global.Telerik.Web.UI.RadNumericTextBox

    '''<summary>
    '''lblMonth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMonth As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblLoadBevoreMonth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLoadBevoreMonth As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''iudLoadBevoreMonth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents iudLoadBevoreMonth As Global.Telerik.Web.UI.RadNumericTextBox

    '''<summary>
    '''lbl1LoadAfterMonth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl1LoadAfterMonth As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''lblLoadAfterMonth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLoadAfterMonth As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''iudLoadAfterMonth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents iudLoadAfterMonth As Global.Telerik.Web.UI.RadNumericTextBox

    '''<summary>
    '''lblLoadBevoreItems control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLoadBevoreItems As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''iudLoadBevoreItems control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents iudLoadBevoreItems As Global.Telerik.Web.UI.RadNumericTextBox

    '''<summary>
    '''lbl1LoadBevoreItems control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl1LoadBevoreItems As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''chkSwitchTempAppointmentOnCreate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkSwitchTempAppointmentOnCreate As Global.Telerik.Web.UI.RadCheckBox
End Class
