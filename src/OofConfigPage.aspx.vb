' Declares the server controls of the OofConfigPage web form as WithEvents fields, in the order of
' its sections: basic switches and navigation buttons, cloud connect settings, Office 365
' connection fields, Active Directory credentials and local Exchange server settings.
Imports galnetix.ci.common
Imports NLog
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports Telerik.Web.UI

Partial Public Class OofConfigPage
    Inherits BasePage


    ''' <summary>
    ''' ASP.NET binds each field to the page control whose ID matches the field name, so a field
    ''' renamed without its control stays Nothing at run time. WithEvents lets Handles clauses in
    ''' this partial class attach to that control's events.
    ''' </summary>
    Protected WithEvents pnlMaster As Panel
    Protected WithEvents myPanel As RadAjaxPanel

    Protected WithEvents RadTabStrip1 As RadTabStrip
    Protected WithEvents RadMultiPage1 As RadMultiPage
    ''' <summary>
    ''' RadPageView1 is the only page view declared, so it is the only view of RadMultiPage1 that
    ''' this class can reach through a field.
    ''' </summary>
    Protected WithEvents RadPageView1 As RadPageView
    Protected WithEvents RadPageLayout1 As RadPageLayout
    Protected WithEvents colBasic As LayoutColumn
    Protected WithEvents pnlHeaderBasic As RadLabel
    Protected WithEvents cbAllInsideCICloudPortal As RadCheckBox
    Protected WithEvents cbNoOwnExchange As RadCheckBox
    Protected WithEvents cbCloudMode As RadCheckBox
    Protected WithEvents cbNoOwnAD As RadCheckBox
    Protected WithEvents cbMultiServer As RadCheckBox
    Protected WithEvents cbUseTLS12 As RadCheckBox
    Protected WithEvents rbConfigTemplates As RadButton
    Protected WithEvents rbConfigGroups As RadButton
    Protected WithEvents rbConfigUsers As RadButton
    Protected WithEvents colCloudConnect As LayoutColumn
    Protected WithEvents lblCloudConnect As RadLabel
    Protected WithEvents lblCustomerID As RadLabel
    ''' <summary>
    ''' A RegularExpressionValidator skips empty input, so a blank customer ID passes this check.
    ''' </summary>
    Protected WithEvents CustomerIDFieldValidator As RegularExpressionValidator
    Protected WithEvents lblWebCode As RadLabel
    Protected WithEvents cbUseOauth As RadCheckBox
    Protected WithEvents cbLicenceFromCICloudPortal As RadCheckBox
    Protected WithEvents colOffice365 As LayoutColumn
    Protected WithEvents pnlHeaderCloud As RadLabel
    Protected WithEvents lblcuser As RadLabel
    Protected WithEvents tbCUser As RadTextBox
    Protected WithEvents lblcpass As RadLabel
    Protected WithEvents tbCPass As RadTextBox
    Protected WithEvents lblcdomain As RadLabel
    Protected WithEvents tbCDomain As RadTextBox
    Protected WithEvents lblcserver As RadLabel
    Protected WithEvents tbCServer As RadTextBox
    Protected WithEvents lblcGroup As RadLabel
    Protected WithEvents tbcGroup As RadTextBox
    Protected WithEvents colActiveDirectory As LayoutColumn
    Protected WithEvents gbActiveDirectory As RadLabel
    Protected WithEvents lblUser As RadLabel
    Protected WithEvents tbUser As RadTextBox
    Protected WithEvents lblPassword As RadLabel
    Protected WithEvents tbPassword As RadTextBox
    Protected WithEvents lblDomain As RadLabel
    Protected WithEvents tbDomain As RadTextBox
    Protected WithEvents colExchangeServer As LayoutColumn
    Protected WithEvents gbLocalExchange As RadLabel
    Protected WithEvents lblExchangeServer As RadLabel
    Protected WithEvents tbExchangeServer As RadTextBox
    ''' <summary>
    ''' lblExchangeVersion is the last control declared here.
    ''' </summary>
    Protected WithEvents lblExchangeVersion As RadLabel

End Class
