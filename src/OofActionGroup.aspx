<%@ Page Title="Absence for a group: deputy" MasterPageFile="~/MasterPageLayout.Master" AutoEventWireup="false" CodeBehind="OofActionGroupPage.aspx.vb" Inherits="galnetix.OofActionGroupPage" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
    <telerik:RadAjaxPanel ID="myPanel" runat="server">
    <asp:HyperLink ID="hlBack" runat="server" NavigateUrl="default.aspx" Text="Back" />
    <h2><asp:Literal ID="ltActionHeader" runat="server" /></h2>

    <asp:Panel ID="fwdUserControl" runat="server">
        <div><telerik:RadLabel ID="lblSelectUser" runat="server" /> <telerik:RadLabel ID="lblfwdRequired" runat="server" Text="*" /></div>
        <div>
            <telerik:RadCheckBox ID="cbForward" runat="server" AutoPostBack="true" />
            <telerik:RadTextBox ID="tbUser" runat="server" />
            <telerik:RadButton ID="btnSearchOpen" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblSearchOpen" runat="server" Text="Search" /></ContentTemplate></telerik:RadButton>
        </div>
    </asp:Panel>

    <asp:Panel ID="pnlGlobalAdressList" runat="server" Visible="false">
        <div><telerik:RadLabel ID="lblMe" runat="server" /></div>
        <div>
            <telerik:RadTextBox ID="tbSearchFor" runat="server" />
            <telerik:RadButton ID="btnSearch" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblSearch" runat="server" Text="Start search" /></ContentTemplate></telerik:RadButton>
            <telerik:RadNumericTextBox ID="numMaxResults" runat="server" Value="50" MinValue="1" />
        </div>
        <div><telerik:RadLabel ID="lblSearchInfo" runat="server" /> <telerik:RadLabel ID="lblInfo" runat="server" /></div>
        <telerik:RadGrid ID="gvForwardUser" runat="server" AutoGenerateColumns="false">
            <MasterTableView DataKeyNames="email_Adress">
                <Columns>
                    <telerik:GridBoundColumn DataField="Name" UniqueName="Name" HeaderText="Name" />
                    <telerik:GridBoundColumn DataField="email_Adress" UniqueName="email_Adress" HeaderText="E-mail" />
                    <telerik:GridBoundColumn DataField="Position" UniqueName="Position" HeaderText="Position" />
                    <telerik:GridBoundColumn DataField="Business_telephone" UniqueName="Business_telephone" HeaderText="Telephone" />
                    <telerik:GridBoundColumn DataField="Office" UniqueName="Office" HeaderText="Office" />
                    <telerik:GridBoundColumn DataField="Department" UniqueName="Department" HeaderText="Department" />
                    <telerik:GridBoundColumn DataField="Company" UniqueName="Company" HeaderText="Company" />
                    <telerik:GridBoundColumn DataField="Alias" UniqueName="Alias" HeaderText="Alias" />
                    <telerik:GridButtonColumn UniqueName="SelectColumn" CommandName="Select" Text="Select" />
                </Columns>
            </MasterTableView>
        </telerik:RadGrid>
        <div>
            <telerik:RadButton ID="btnAccept" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblAccept" runat="server" Text="Apply" /></ContentTemplate></telerik:RadButton>
            <telerik:RadButton ID="btnCancelSelection" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblCancelSelection" runat="server" Text="Cancel" /></ContentTemplate></telerik:RadButton>
            <telerik:RadLabel ID="lblSelectBeforeApply" runat="server" />
        </div>
    </asp:Panel>

    <asp:Panel ID="pnlWarning" runat="server" Visible="false">
        <telerik:RadLabel ID="lblWarning" runat="server" />
        <telerik:RadButton ID="btnClose" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblClose" runat="server" Text="Close" /></ContentTemplate></telerik:RadButton>
    </asp:Panel>

    <asp:Panel ID="pnlMainButtons" runat="server">
        <telerik:RadLabel ID="lblInputRequired" runat="server" />
        <telerik:RadButton ID="btnPrevious" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblPrevious" runat="server" Text="Previous" /></ContentTemplate></telerik:RadButton>
        <telerik:RadButton ID="btnSave" runat="server"><ContentTemplate><asp:Literal ID="lblSave" runat="server" Text="Next" /></ContentTemplate></telerik:RadButton>
        <telerik:RadButton ID="btnCancel" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblCancel" runat="server" Text="Cancel" /></ContentTemplate></telerik:RadButton>
    </asp:Panel>
    </telerik:RadAjaxPanel>
    <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
</asp:Content>
