<%@ Page Title="Options" MasterPageFile="~/MasterPageLayout.Master" AutoEventWireup="false" CodeBehind="OofConfigPage.aspx.vb" Inherits="galnetix.OofConfigPage" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
    <asp:Panel ID="pnlMaster" runat="server">
    <telerik:RadAjaxPanel ID="myPanel" runat="server">
        <telerik:RadTabStrip ID="RadTabStrip1" runat="server" MultiPageID="RadMultiPage1" SelectedIndex="0">
            <Tabs>
                <telerik:RadTab Text="Basic" PageViewID="RadPageView1" />
                <telerik:RadTab Text="Calendar" PageViewID="RadPageView2" />
                <telerik:RadTab Text="Access" PageViewID="RadPageView3" />
                <telerik:RadTab Text="Administrator" PageViewID="RadPageView4" />
                <telerik:RadTab Text="Extended" PageViewID="RadPageView5" />
                <telerik:RadTab Text="Parameters" PageViewID="RadPageView6" />
                <telerik:RadTab Text="Report" PageViewID="RadPageView8" />
                <telerik:RadTab Text="Registration" PageViewID="RadPageView9" />
            </Tabs>
        </telerik:RadTabStrip>
        <telerik:RadMultiPage ID="RadMultiPage1" runat="server" SelectedIndex="0">
            <telerik:RadPageView ID="RadPageView1" runat="server">
                <telerik:RadPageLayout ID="RadPageLayout1" runat="server">
                    <Rows><telerik:LayoutRow><Columns>
                        <telerik:LayoutColumn ID="colBasic" runat="server">
            <div><telerik:RadLabel ID="pnlHeaderBasic" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbAllInsideCICloudPortal" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbNoOwnExchange" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbCloudMode" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbNoOwnAD" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbMultiServer" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbUseTLS12" runat="server" /></div>
            <div><telerik:RadButton ID="rbConfigTemplates" runat="server" Text="Templates" CausesValidation="false" /></div>
            <div><telerik:RadButton ID="rbConfigGroups" runat="server" Text="Groups" CausesValidation="false" /></div>
            <div><telerik:RadButton ID="rbConfigUsers" runat="server" Text="Users" CausesValidation="false" /></div>
                        </telerik:LayoutColumn>
                        <telerik:LayoutColumn ID="colCloudConnect" runat="server">
            <div><telerik:RadLabel ID="lblCloudConnect" runat="server" /></div>
            <div><telerik:RadLabel ID="lblCustomerID" runat="server" /> <telerik:RadTextBox ID="tbCustomerID" runat="server" /> <asp:RegularExpressionValidator ID="CustomerIDFieldValidator" runat="server" ControlToValidate="tbCustomerID" ValidationExpression=".*" Display="Dynamic" Text="*" /></div>
            <div><telerik:RadLabel ID="lblWebCode" runat="server" /> <telerik:RadTextBox ID="tbWebCode" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbUseOauth" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbLicenceFromCICloudPortal" runat="server" /></div>
            <div><asp:Button ID="btConnectPortal" runat="server" Text="Connect" CausesValidation="false" /></div>
            <div><asp:Button ID="btChangePortal" runat="server" Text="Change" CausesValidation="false" /></div>
            <div><telerik:RadCheckBox ID="cbIsCIPVerified" runat="server" /></div>
                        </telerik:LayoutColumn>
                        <telerik:LayoutColumn ID="colOffice365" runat="server">
            <div><telerik:RadLabel ID="pnlHeaderCloud" runat="server" /></div>
            <div><telerik:RadLabel ID="lblcuser" runat="server" /> <telerik:RadTextBox ID="tbCUser" runat="server" /></div>
            <div><telerik:RadLabel ID="lblcpass" runat="server" /> <telerik:RadTextBox ID="tbCPass" runat="server" /></div>
            <div><telerik:RadLabel ID="lblcdomain" runat="server" /> <telerik:RadTextBox ID="tbCDomain" runat="server" /></div>
            <div><telerik:RadLabel ID="lblcserver" runat="server" /> <telerik:RadTextBox ID="tbCServer" runat="server" /></div>
            <div><telerik:RadLabel ID="lblcGroup" runat="server" /> <telerik:RadTextBox ID="tbcGroup" runat="server" /></div>
                        </telerik:LayoutColumn>
                        <telerik:LayoutColumn ID="colActiveDirectory" runat="server">
            <div><telerik:RadLabel ID="gbActiveDirectory" runat="server" /></div>
            <div><telerik:RadLabel ID="lblUser" runat="server" /> <telerik:RadTextBox ID="tbUser" runat="server" /></div>
            <div><telerik:RadLabel ID="lblPassword" runat="server" /> <telerik:RadTextBox ID="tbPassword" runat="server" /></div>
            <div><telerik:RadLabel ID="lblDomain" runat="server" /> <telerik:RadTextBox ID="tbDomain" runat="server" /></div>
                        </telerik:LayoutColumn>
                        <telerik:LayoutColumn ID="colExchangeServer" runat="server">
            <div><telerik:RadLabel ID="gbLocalExchange" runat="server" /></div>
            <div><telerik:RadLabel ID="lblExchangeServer" runat="server" /> <telerik:RadTextBox ID="tbExchangeServer" runat="server" /></div>
            <div><telerik:RadLabel ID="lblExchangeVersion" runat="server" /> <asp:RadioButtonList ID="rbExchange2010" runat="server"><asp:ListItem Text="2019 / 2016 / 2013 / 2010" Value="2019 / 2016 / 2013 / 2010" Selected="True" /></asp:RadioButtonList></div>
            <div><telerik:RadCheckBox ID="cbUseSSL2010" runat="server" /></div>
                        </telerik:LayoutColumn>
                        <telerik:LayoutColumn ID="colServiceMailbox" runat="server">
            <div><telerik:RadLabel ID="gbServiceMailbox" runat="server" /></div>
            <div><telerik:RadLabel ID="lbltbEWSMail" runat="server" /> <telerik:RadTextBox ID="tbEWSMail" runat="server" /> <telerik:RadLabel ID="lblhlptbEWSMail" runat="server" /></div>
            <div><telerik:RadLabel ID="lbltbEWSServerUrl" runat="server" /> <telerik:RadTextBox ID="tbEWSServerUrl" runat="server" /> <telerik:RadLabel ID="lblInfoEWSServerUrl" runat="server" /></div>
                        </telerik:LayoutColumn>
                        <telerik:LayoutColumn ID="colCmdLet" runat="server">
            <div><telerik:RadLabel ID="gbCMDLet" runat="server" /> <telerik:RadTextBox ID="tbCMDLET" runat="server" TextMode="MultiLine" Rows="3" /></div>
                        </telerik:LayoutColumn>
                    </Columns></telerik:LayoutRow></Rows>
                </telerik:RadPageLayout>
            </telerik:RadPageView>
            <telerik:RadPageView ID="RadPageView2" runat="server">
                <asp:Panel ID="pnlCalendar" runat="server">
            <div><telerik:RadLabel ID="pnlHeaderCalendar" runat="server" /></div>
            <div><telerik:RadLabel ID="lblWeekstart" runat="server" /> <telerik:RadDropDownList ID="cboWeekstart" runat="server" /></div>
            <div><telerik:RadLabel ID="lblWorkingday" runat="server" /> <telerik:RadTextBox ID="tbWorkingdays" runat="server" /></div>
            <div><telerik:RadLabel ID="lblDaydifference" runat="server" /> <telerik:RadTextBox ID="tbDaydifference" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkSetOnly" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkAllowScheduledDate" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkAllowTemplateInDate" runat="server" /></div>
            <div><telerik:RadLabel ID="lbltxtGroupTemplates" runat="server" /> <telerik:RadTextBox ID="txtGroupTemplates" runat="server" /> <telerik:RadLabel ID="lblhlptxtGroupTemplates" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkShowCalendarOptions" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkSetLocal" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkSetPublic" runat="server" /></div>
            <div><telerik:RadLabel ID="lbltxtPublic" runat="server" /> <telerik:RadTextBox ID="txtPublic" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkPublicFolderIsRessource" runat="server" /></div>
            <div><telerik:RadLabel ID="lbltxtPublicArt" runat="server" /> <telerik:RadTextBox ID="txtPublicArt" runat="server" /></div>
            <div><telerik:RadLabel ID="lbltxtDFStr" runat="server" /> <telerik:RadTextBox ID="txtDFStr" runat="server" /> <telerik:RadLabel ID="lblhlptxtDFStr" runat="server" /></div>
            <div><telerik:RadLabel ID="lblReCreate" runat="server" /></div>
            <div><telerik:RadButton ID="bnStartRecreate" runat="server" Text="Re-create" CausesValidation="false" /></div>
            <div><telerik:RadLabel ID="lblMaxAppLength" runat="server" /> <telerik:RadNumericTextBox ID="iudDuration" runat="server" /></div>
            <div><telerik:RadLabel ID="lblMonth" runat="server" /></div>
            <div><telerik:RadLabel ID="lblLoadBevoreMonth" runat="server" /> <telerik:RadNumericTextBox ID="iudLoadBevoreMonth" runat="server" /></div>
            <div><telerik:RadLabel ID="lbl1LoadAfterMonth" runat="server" /></div>
            <div><telerik:RadLabel ID="lblLoadAfterMonth" runat="server" /> <telerik:RadNumericTextBox ID="iudLoadAfterMonth" runat="server" /></div>
            <div><telerik:RadLabel ID="lblLoadBevoreItems" runat="server" /> <telerik:RadNumericTextBox ID="iudLoadBevoreItems" runat="server" /></div>
            <div><telerik:RadLabel ID="lbl1LoadBevoreItems" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkSwitchTempAppointmentOnCreate" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkAllowRecurrenceApps" runat="server" /></div>
                </asp:Panel>
            </telerik:RadPageView>
            <telerik:RadPageView ID="RadPageView3" runat="server">
                <asp:Panel ID="lblAccess" runat="server">
            <div><telerik:RadLabel ID="pnlHeaderAccess" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkAllowEMail" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkAllowCalendar" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkAllowTask" runat="server" /></div>
            <div><telerik:RadLabel ID="lbltxtGroup" runat="server" /> <telerik:RadTextBox ID="txtGroup" runat="server" /> <telerik:RadLabel ID="lblhlptxtGroup" runat="server" /></div>
            <div><telerik:RadLabel ID="lbltxtHideCategoryMail" runat="server" /> <telerik:RadTextBox ID="txtHideCategoryMail" runat="server" /> <telerik:RadLabel ID="lblhlptxtHideCategoryMail" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkAllowDelegate" runat="server" /></div>
            <div><telerik:RadLabel ID="lbltxtGroupDelegate" runat="server" /> <telerik:RadTextBox ID="txtGroupDelegate" runat="server" /> <telerik:RadLabel ID="lblhlptxtGroupDelegate" runat="server" /></div>
            <div><telerik:RadLabel ID="lbltxtDelegateConfig" runat="server" /> <telerik:RadTextBox ID="txtDelegateConfig" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkSendDelegateReport" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbWLBActive" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbWLBAllowPrivate" runat="server" /></div>
            <div><telerik:RadLabel ID="lblWLBGroup" runat="server" /> <telerik:RadTextBox ID="tbWLBGroup" runat="server" /> <telerik:RadLabel ID="lblhlptbWLBGroup" runat="server" /></div>
                </asp:Panel>
            </telerik:RadPageView>
            <telerik:RadPageView ID="RadPageView4" runat="server">
                <asp:Panel ID="lblAdministrator" runat="server">
            <div><telerik:RadLabel ID="pnlHeaderAdministrator" runat="server" /></div>
            <div><telerik:RadLabel ID="lblAdminpass" runat="server" /> <telerik:RadTextBox ID="txtAdminpass" runat="server" /></div>
            <div><telerik:RadLabel ID="lblName" runat="server" /> <telerik:RadTextBox ID="txtName" runat="server" /></div>
            <div><telerik:RadLabel ID="lblEMail" runat="server" /> <telerik:RadTextBox ID="txtEMail" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkSubjectFromList" runat="server" /></div>
            <div><telerik:RadButton ID="bnSubjectList" runat="server" Text="Subjects" CausesValidation="false" /> <telerik:RadComboBox ID="cbLng" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkSaveOOFState" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkAllowTimelineforEveryone" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbHideUserPreview" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbUpdateCheckAuto" runat="server" /></div>
            <div><telerik:RadLabel ID="lblMoreDomains" runat="server" /> <telerik:RadTextBox ID="tbMoreDomains" runat="server" TextMode="MultiLine" Rows="3" /></div>
            <div><telerik:RadLabel ID="lbltxtTemplateDir" runat="server" /> <telerik:RadTextBox ID="txtTemplateDir" runat="server" /></div>
            <div><telerik:RadLabel ID="lbltxtShutdown" runat="server" /> <telerik:RadTextBox ID="txtShutdown" runat="server" /></div>
            <div><telerik:RadLabel ID="lblLogLevel" runat="server" /> <telerik:RadDropDownList ID="cboLoglevel" runat="server" /></div>
                </asp:Panel>
            </telerik:RadPageView>
            <telerik:RadPageView ID="RadPageView5" runat="server">
                <asp:Panel ID="lblExtend" runat="server">
            <div><telerik:RadLabel ID="pnlHeaderExtend" runat="server" /></div>
            <div><telerik:RadLabel ID="gbGlobalSettings" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkForwardADOnly" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkForwardRuleAsAttachment" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkDeleteADForwardingToo" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkAutoSyncAd2Contact" runat="server" /></div>
            <div><telerik:RadLabel ID="lblLastSync" runat="server" /> <telerik:RadDatePicker ID="rdpccAutosyncUserNewer" runat="server" /></div>
            <div><telerik:RadLabel ID="lblGroup1" runat="server" /> <telerik:RadComboBox ID="tbGroupADFilter1" runat="server" AllowCustomText="true" /></div>
            <div><telerik:RadLabel ID="lblGroup2" runat="server" /> <telerik:RadComboBox ID="tbGroupADFilter2" runat="server" AllowCustomText="true" /></div>
            <div><telerik:RadLabel ID="lblGroup3" runat="server" /> <telerik:RadComboBox ID="tbGroupADFilter3" runat="server" AllowCustomText="true" /> <telerik:RadLabel ID="lblhlpGroup" runat="server" /></div>
            <div><telerik:RadLabel ID="lblGalDisplay" runat="server" /> <telerik:RadTextBox ID="txtGALDisplay" runat="server" /></div>
            <div><telerik:RadLabel ID="lblColorRequired" runat="server" /> <telerik:RadColorPicker ID="ColorBnRequired" runat="server" /></div>
            <div><telerik:RadButton ID="bnDefaultColor" runat="server" Text="Default color" CausesValidation="false" /></div>
            <div><telerik:RadCheckBox ID="chkNRoS" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbAllowUserFa" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbShowMeButton" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbAllowUserDelegate" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkNoControlPanel" runat="server" /></div>
            <div><telerik:RadLabel ID="gbMore" runat="server" /></div>
            <div><telerik:RadLabel ID="lbltbextension" runat="server" /> <telerik:RadTextBox ID="tbextension" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkLowerCaseMail" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkResetOofRules" runat="server" /></div>
            <div><telerik:RadLabel ID="gbButtons" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkShowADPickerBn" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkShowCNOUSelector" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkShowADGroupSelector" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkShowOUSelector" runat="server" /></div>
            <div><telerik:RadLabel ID="lbltbEWSSettingsUrl" runat="server" /> <telerik:RadTextBox ID="tbEWSSettingsUrl" runat="server" /> <telerik:RadLabel ID="lblInfoEWSSettingsURL" runat="server" /></div>
            <div><telerik:RadLabel ID="lblbgwUpDown" runat="server" /> <telerik:RadTextBox ID="bgwUpDown" runat="server" /></div>
            <div><telerik:RadLabel ID="lblBwgInfo" runat="server" /></div>
                </asp:Panel>
            </telerik:RadPageView>
            <telerik:RadPageView ID="RadPageView6" runat="server">
                <asp:Panel ID="lblParameter" runat="server">
            <div><telerik:RadLabel ID="pnlHeaderParameters" runat="server" /></div>
            <div><telerik:RadLabel ID="lblParamInfo1" runat="server" /></div>
            <div><telerik:RadLabel ID="lblParamInfo2" runat="server" /></div>
            <div><telerik:RadLabel ID="lblParamInfo3" runat="server" /></div>
            <div><telerik:RadLabel ID="lblParamInfo4" runat="server" /> <telerik:RadTextBox ID="tbClpAdmin" runat="server" /></div>
            <div><telerik:RadLabel ID="lblParamInfo5" runat="server" /></div>
            <div><telerik:RadLabel ID="lblParamInfo6" runat="server" /> <telerik:RadTextBox ID="tbClpUser" runat="server" /></div>
            <div><telerik:RadLabel ID="lblParamInfo7" runat="server" /></div>
            <div><telerik:RadLabel ID="lblProxyUser" runat="server" /> <telerik:RadTextBox ID="tbProxyUser" runat="server" /></div>
            <div><telerik:RadLabel ID="lblProxyPassword" runat="server" /> <telerik:RadTextBox ID="tbProxyPassword" runat="server" /></div>
                </asp:Panel>
            </telerik:RadPageView>
            <telerik:RadPageView ID="RadPageView8" runat="server">
                <asp:Panel ID="pnlReport" runat="server">
            <div><telerik:RadLabel ID="pnlHeaderReport" runat="server" /></div>
            <div><telerik:RadCheckBox ID="chkSendLogsbyMail" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbReportOnlyIfErrors" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbAttachLogs" runat="server" /></div>
            <div><telerik:RadLabel ID="lblMailSrv" runat="server" /> <telerik:RadTextBox ID="tbMailSrv" runat="server" /></div>
            <div><telerik:RadLabel ID="lblMailSrvPort" runat="server" /> <telerik:RadTextBox ID="tbMailSrvPort" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbMailUseSSL" runat="server" /></div>
            <div><telerik:RadLabel ID="lblMailUsr" runat="server" /> <telerik:RadTextBox ID="tbeMailUsr" runat="server" /></div>
            <div><telerik:RadLabel ID="lblMailPass" runat="server" /> <telerik:RadTextBox ID="tbeMailPass" runat="server" /></div>
            <div><telerik:RadLabel ID="lblMailFrom" runat="server" /> <telerik:RadTextBox ID="tbeMailFrom" runat="server" /> <telerik:RadLabel ID="lblhlpMailFrom" runat="server" /></div>
            <div><telerik:RadLabel ID="lblMailTo" runat="server" /> <telerik:RadTextBox ID="tbeMailTO" runat="server" /> <telerik:RadLabel ID="lblhlpMailTo" runat="server" /></div>
            <div><telerik:RadLabel ID="lblMailSubject" runat="server" /> <telerik:RadTextBox ID="tbeMailSubject" runat="server" /> <telerik:RadLabel ID="lblhlpMailSubject" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbLogsJustOnError" runat="server" /></div>
                </asp:Panel>
            </telerik:RadPageView>
            <telerik:RadPageView ID="RadPageView9" runat="server">
                <asp:Panel ID="pnlRegistration" runat="server">
            <div><telerik:RadLabel ID="pnlHeaderRegistration" runat="server" /></div>
            <div><telerik:RadLabel ID="lblModeInfo" runat="server" /></div>
            <div><telerik:RadLabel ID="lblTextBoxName" runat="server" /> <telerik:RadTextBox ID="TextBoxName" runat="server" /></div>
            <div><telerik:RadLabel ID="lblTextBoxUsers" runat="server" /> <telerik:RadTextBox ID="TextBoxUsers" runat="server" /></div>
            <div><telerik:RadLabel ID="lblDateTimePicker1" runat="server" /> <telerik:RadDatePicker ID="DateTimePicker1" runat="server" /></div>
            <div><telerik:RadLabel ID="lblNumericUpDown1" runat="server" /> <telerik:RadNumericTextBox ID="NumericUpDown1" runat="server" /></div>
            <div><telerik:RadLabel ID="lblTextBoxSerial" runat="server" /> <telerik:RadTextBox ID="TextBoxSerial" runat="server" /></div>
            <div><telerik:RadCheckBox ID="cbIsProviderLicense" runat="server" /></div>
            <div><telerik:RadLabel ID="lblProviderLicense" runat="server" /></div>
            <div><telerik:RadButton ID="bcCmdlet" runat="server" Text="Cmdlet" CausesValidation="false" /></div>
                </asp:Panel>
            </telerik:RadPageView>
        </telerik:RadMultiPage>
        <div><telerik:RadLabel ID="lblGobalInfo" runat="server" /> <telerik:RadLabel ID="lblFBA" runat="server" /> <telerik:RadLabel ID="lblSSL" runat="server" /> <telerik:RadLabel ID="lblRequiredInputColor" runat="server" /></div>
        <telerik:RadButton ID="bnSave" runat="server" Text="Save" />
    </telerik:RadAjaxPanel>
    </asp:Panel>
    <asp:Panel ID="pnlNoMaster" runat="server" Visible="false">
        <h3><telerik:RadLabel ID="lblNoMasterUser" runat="server" Text="Options" /></h3>
        <p><telerik:RadLabel ID="lblNoMasterUserText1" runat="server" Text="You are not an administrator of this site." /></p>
        <p><telerik:RadLabel ID="lblNoMasterUserText2" runat="server" Text="Ask an administrator for access." /></p>
    </asp:Panel>
    <telerik:RadWindowManager ID="RadWindowManager1" runat="server" />
</asp:Content>
