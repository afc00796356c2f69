<%@ Page Title="Absence: message" MasterPageFile="~/MasterPageLayout.Master" AutoEventWireup="false" CodeBehind="OofAction3.aspx.vb" Inherits="galnetix.OofAction3Page" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
    <telerik:RadAjaxPanel ID="myPanel" runat="server">
    <asp:HyperLink ID="hlBack" runat="server" NavigateUrl="OofAction2.aspx" Text="Back" />
    <h2><asp:Literal ID="ltActionHeader" runat="server" /></h2>
    <telerik:RadWizard ID="RadWizard" runat="server" ActiveStepIndex="2">
        <WizardSteps>
            <telerik:RadWizardStep ID="RadWizardStep1" runat="server" Title="Step 1" />
            <telerik:RadWizardStep ID="RadWizardStep2" runat="server" Title="Step 2" />
            <telerik:RadWizardStep ID="RadWizardStep3" runat="server" Title="Step 3" />
        </WizardSteps>
    </telerik:RadWizard>

    <div><telerik:RadLabel ID="uiGBPreview" runat="server" /></div>
    <div><telerik:RadCheckBox ID="cbUseSameMessage" runat="server" AutoPostBack="true" /> <asp:Literal ID="ltcbUseSameMessage" runat="server" Text="False" /></div>
    <telerik:RadLabel ID="lblMessage" runat="server" />
    <asp:Panel ID="pnlMessage" runat="server">
        <iframe id="iFrameExternal" runat="server" width="100%" height="200"></iframe>
    </asp:Panel>
    <asp:Panel ID="pnlMessageInt" runat="server">
        <telerik:RadLabel ID="lblMessageInternal" runat="server" />
        <asp:Panel ID="pnlInternalMessage" runat="server">
            <iframe id="iFrameInternal" runat="server" width="100%" height="200"></iframe>
        </asp:Panel>
    </asp:Panel>

    <div><telerik:RadLabel ID="gbRecipient" runat="server" /></div>
    <div><telerik:RadCheckBox ID="cbSendOutside" runat="server" AutoPostBack="true" /> <asp:Literal ID="ltcbSendOutside" runat="server" Text="False" /></div>
    <div><telerik:RadButton ID="rbSendJustKnown" runat="server" ButtonType="ToggleButton" ToggleType="Radio" GroupName="SendOutside" AutoPostBack="true" CausesValidation="false" /> <asp:Literal ID="ltrbSendJustKnown" runat="server" Text="False" /></div>
    <div><telerik:RadButton ID="rbSendAll" runat="server" ButtonType="ToggleButton" ToggleType="Radio" GroupName="SendOutside" AutoPostBack="true" CausesValidation="false" /> <asp:Literal ID="ltrbSendAll" runat="server" Text="False" /></div>

    <asp:Panel ID="pnlgbOptions" runat="server">
        <telerik:RadLabel ID="gbOptions" runat="server" />
        <telerik:RadButton ID="rbAppointmenttype0" runat="server" ButtonType="ToggleButton" ToggleType="Radio" GroupName="Appointmenttype" />
        <telerik:RadButton ID="rbAppointmenttype1" runat="server" ButtonType="ToggleButton" ToggleType="Radio" GroupName="Appointmenttype" />
        <telerik:RadButton ID="rbAppointmenttype2" runat="server" ButtonType="ToggleButton" ToggleType="Radio" GroupName="Appointmenttype" />
    </asp:Panel>

    <asp:Panel ID="pnlWarning" runat="server" Visible="false">
        <telerik:RadLabel ID="lblWarning" runat="server" />
        <telerik:RadButton ID="btnClose" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblClose" runat="server" Text="Close" /></ContentTemplate></telerik:RadButton>
    </asp:Panel>

    <asp:Panel ID="pnlQuestion" runat="server" Visible="false">
        <telerik:RadLabel ID="lblQuestion" runat="server" />
        <telerik:RadButton ID="btnYes" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblYes" runat="server" Text="Yes" /></ContentTemplate></telerik:RadButton>
        <telerik:RadButton ID="btnNo" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblNo" runat="server" Text="No" /></ContentTemplate></telerik:RadButton>
    </asp:Panel>

    <asp:Panel ID="pnlMainButtons" runat="server">
        <telerik:RadLabel ID="lblInputRequired" runat="server" />
        <telerik:RadButton ID="btnPrevious" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblPrevious" runat="server" Text="Previous" /></ContentTemplate></telerik:RadButton>
        <telerik:RadButton ID="btnSave" runat="server"><ContentTemplate><asp:Literal ID="lblSave" runat="server" Text="Save" /></ContentTemplate></telerik:RadButton>
        <telerik:RadButton ID="btnCancel" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblCancel" runat="server" Text="Cancel" /></ContentTemplate></telerik:RadButton>
    </asp:Panel>

    <p><asp:Literal ID="Literal1" runat="server" /></p>
    <asp:Panel ID="pnlGroup" runat="server">
        <asp:ObjectDataSource ID="GroupsDataSource" runat="server" TypeName="galnetix.Services.GroupService" SelectMethod="GetGroups" />
        <telerik:RadComboBox ID="GroupCombo" runat="server" DataSourceID="GroupsDataSource" DataTextField="Groupname" DataValueField="Groupname">
            <HeaderTemplate>
                <asp:Literal ID="LiteralHeaderGroup" runat="server" Text="Group" /> / <asp:Literal ID="LiteralHeaderMembers" runat="server" Text="Priority" />
            </HeaderTemplate>
        </telerik:RadComboBox>
        <telerik:RadButton ID="btnProcessGroup" runat="server" Text="Create for group" CausesValidation="false" />
    </asp:Panel>
    </telerik:RadAjaxPanel>
    <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
</asp:Content>
