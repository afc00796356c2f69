' Declares the server controls of a configuration page, built on BasePage, as protected WithEvents
' fields of a partial class. The controls are mostly Telerik check boxes, labels, text boxes and
' combo boxes, plus a date picker, a color picker, a button, a page view and one standard panel.
' No logic is declared here; the fields give code in the class typed access to those controls and
' their events.
Imports System.Net.Mail
Imports System.Web
Imports System.Web.UI
Imports Independentsoft.Webdav.Constants
Imports Telerik.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO.Compression

Partial Public Class OofConfigPage
    Inherits BasePage

    ''' <summary>
    ''' ASP.NET fills each field from the markup control whose ID matches its name, so renaming a
    ''' field or an ID without the other leaves the field Nothing at run time. WithEvents lets
    ''' handlers in this class bind to a control's events with Handles clauses.
    ''' </summary>
    Protected WithEvents chkForwardRuleAsAttachment As Telerik.Web.UI.RadCheckBox
    Protected WithEvents chkDeleteADForwardingToo As Telerik.Web.UI.RadCheckBox
    Protected WithEvents chkAutoSyncAd2Contact As Telerik.Web.UI.RadCheckBox
    Protected WithEvents lblLastSync As Telerik.Web.UI.RadLabel
    Protected WithEvents rdpccAutosyncUserNewer As Telerik.Web.UI.RadDatePicker
    Protected WithEvents lblGroup1 As Telerik.Web.UI.RadLabel
    ''' <summary>
    ''' The three group filters are RadComboBox controls, so they carry an item list and a selected
    ''' value rather than only the free text of the RadTextBox fields.
    ''' </summary>
    Protected WithEvents tbGroupADFilter1 As Telerik.Web.UI.RadComboBox
    Protected WithEvents lblGroup2 As Telerik.Web.UI.RadLabel
    Protected WithEvents tbGroupADFilter2 As Telerik.Web.UI.RadComboBox
    Protected WithEvents lblGroup3 As Telerik.Web.UI.RadLabel
    Protected WithEvents tbGroupADFilter3 As Telerik.Web.UI.RadComboBox
    Protected WithEvents lblhlpGroup As Telerik.Web.UI.RadLabel
    Protected WithEvents lblGalDisplay As Telerik.Web.UI.RadLabel
    Protected WithEvents txtGALDisplay As Telerik.Web.UI.RadTextBox
    Protected WithEvents lblColorRequired As Telerik.Web.UI.RadLabel
    Protected WithEvents ColorBnRequired As Telerik.Web.UI.RadColorPicker
    Protected WithEvents bnDefaultColor As Telerik.Web.UI.RadButton
    Protected WithEvents chkNRoS As Telerik.Web.UI.RadCheckBox
    Protected WithEvents cbAllowUserFa As Telerik.Web.UI.RadCheckBox
    Protected WithEvents cbShowMeButton As Telerik.Web.UI.RadCheckBox
    Protected WithEvents cbAllowUserDelegate As Telerik.Web.UI.RadCheckBox
    Protected WithEvents chkNoControlPanel As Telerik.Web.UI.RadCheckBox
    Protected WithEvents gbMore As Telerik.Web.UI.RadLabel
    Protected WithEvents lbltbextension As Telerik.Web.UI.RadLabel
    Protected WithEvents tbextension As Telerik.Web.UI.RadTextBox
    Protected WithEvents chkLowerCaseMail As Telerik.Web.UI.RadCheckBox
    Protected WithEvents chkResetOofRules As Telerik.Web.UI.RadCheckBox
    Protected WithEvents gbButtons As Telerik.Web.UI.RadLabel
    Protected WithEvents chkShowADPickerBn As Telerik.Web.UI.RadCheckBox
    Protected WithEvents chkShowCNOUSelector As Telerik.Web.UI.RadCheckBox
    Protected WithEvents chkShowADGroupSelector As Telerik.Web.UI.RadCheckBox
    Protected WithEvents chkShowOUSelector As Telerik.Web.UI.RadCheckBox
    Protected WithEvents lbltbEWSSettingsUrl As Telerik.Web.UI.RadLabel
    Protected WithEvents tbEWSSettingsUrl As Telerik.Web.UI.RadTextBox
    Protected WithEvents lblInfoEWSSettingsURL As Telerik.Web.UI.RadLabel
    Protected WithEvents lblbgwUpDown As Telerik.Web.UI.RadLabel
    ''' <summary>
    ''' bgwUpDown is declared as a RadTextBox, so its value is read and written as text.
    ''' </summary>
    Protected WithEvents bgwUpDown As Telerik.Web.UI.RadTextBox
    Protected WithEvents lblBwgInfo As Telerik.Web.UI.RadLabel
    Protected WithEvents RadPageView6 As Telerik.Web.UI.RadPageView
    ''' <summary>
    ''' Despite its prefix, this field is a plain WebControls.Panel, while pnlHeaderParameters below
    ''' is a RadLabel; code must use each by its declared type.
    ''' </summary>
    Protected WithEvents lblParameter As WebControls.Panel
    Protected WithEvents pnlHeaderParameters As Telerik.Web.UI.RadLabel
    Protected WithEvents lblParamInfo1 As Telerik.Web.UI.RadLabel
    Protected WithEvents lblParamInfo2 As Telerik.Web.UI.RadLabel
    Protected WithEvents lblParamInfo3 As Telerik.Web.UI.RadLabel
    Protected WithEvents lblParamInfo4 As Telerik.Web.UI.RadLabel
    Protected WithEvents tbClpAdmin As Telerik.Web.UI.RadTextBox
    Protected WithEvents lblParamInfo5 As Telerik.Web.UI.RadLabel
    Protected WithEvents lblParamInfo6 As Telerik.Web.UI.RadLabel
    Protected WithEvents tbClpUser As Telerik.Web.UI.RadTextBox
    Protected WithEvents lblParamInfo7 As Telerik.Web.UI.RadLabel
End Class
