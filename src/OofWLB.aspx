<%@ Page Title="Work-life balance" MasterPageFile="~/MasterPageLayout.Master" AutoEventWireup="false" CodeBehind="spliOofWLB.aspx.vb" Inherits="galnetix.OofWLBPage" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
    <telerik:RadAjaxPanel ID="myPanel" runat="server">
    <h2><telerik:RadLabel ID="lblTop" runat="server" /></h2>
    <asp:HyperLink ID="hlBack" runat="server" NavigateUrl="OofAction2.aspx" Text="Back" />
    <p><asp:Literal ID="lblSD" runat="server" /></p>
    <div>
        <telerik:RadButton ID="bnWLBGetState" runat="server" Text="Get state" CausesValidation="false" />
        <telerik:RadCheckBox ID="cbWLBRuleExist" runat="server" />
        <telerik:RadButton ID="bnWLBMoveToInbox" runat="server" Text="Move to inbox" CausesValidation="false" />
        <telerik:RadLabel ID="lblItemsInFolder" runat="server" />
    </div>
    <asp:Panel ID="pnlDateTime" runat="server">
        <div><telerik:RadLabel ID="gbDefine" runat="server" /></div>
        <div>
            <telerik:RadLabel ID="lblFrom" runat="server" />
            <telerik:RadDatePicker ID="jsccWLBStartDate" runat="server" AutoPostBack="true" /> <asp:Literal ID="ltDatePickerStartDate" runat="server" />
            <asp:Panel ID="pnlStartTime" runat="server"><telerik:RadComboBox ID="jsccWLBStartTime" runat="server" /></asp:Panel>
        </div>
        <div>
            <telerik:RadLabel ID="lblTo" runat="server" />
            <telerik:RadDatePicker ID="jsccWLBEndDate" runat="server" AutoPostBack="true" /> <asp:Literal ID="ltDatePickerEndDate" runat="server" />
            <asp:Panel ID="pnlEndTime" runat="server"><telerik:RadComboBox ID="jsccWLBEndTime" runat="server" /></asp:Panel>
        </div>
    </asp:Panel>
    <div><telerik:RadLabel ID="lblPriority" runat="server" /></div>
    <div><telerik:RadCheckBox ID="cbJustWLB" runat="server" /></div>
    <div><telerik:RadButton ID="bnAdmin" runat="server" Text="Administration" CausesValidation="false" /></div>
    <asp:Panel ID="gbWLB1Admin" runat="server">
        <div><telerik:RadLabel ID="gbWLBAdmin" runat="server" Text="Administration" /></div>
        <telerik:RadButton ID="bnWLBCreateFolder" runat="server" Text="Create folder" CausesValidation="false" />
        <telerik:RadButton ID="bnWLBShowFolder" runat="server" Text="Show folder" CausesValidation="false" />
        <telerik:RadButton ID="bnWLBHideFolder" runat="server" Text="Hide folder" CausesValidation="false" />
        <telerik:RadButton ID="bnWLBDeleteFolder" runat="server" Text="Delete folder" CausesValidation="false" />
        <telerik:RadButton ID="bnWLBMoveToWLB" runat="server" Text="Move to WLB" CausesValidation="false" />
        <telerik:RadButton ID="bnWLBCreateRule" runat="server" Text="Create rule" CausesValidation="false" />
        <telerik:RadButton ID="bnWLBDeleteRule" runat="server" Text="Delete rule" CausesValidation="false" />
        <telerik:RadButton ID="bnWLBGetRule" runat="server" Text="Get rule" CausesValidation="false" />
        <div><telerik:RadLabel ID="lblWLBInfo" runat="server" /></div>
    </asp:Panel>
    <div>
        <telerik:RadButton ID="btOK" runat="server" Text="OK" CausesValidation="false" />
        <telerik:RadButton ID="btCancel" runat="server" Text="Cancel" CausesValidation="false" />
    </div>
    <asp:Panel ID="pnlWarning" runat="server" Visible="false">
        <telerik:RadLabel ID="lblWarning" runat="server" />
        <telerik:RadButton ID="btnClose" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblClose" runat="server" Text="Close" /></ContentTemplate></telerik:RadButton>
    </asp:Panel>
    </telerik:RadAjaxPanel>
    <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
</asp:Content>
