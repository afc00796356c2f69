<%@ Page Title="Address list" MasterPageFile="~/MasterPageLayout.Master" AutoEventWireup="false" CodeBehind="OofGalPage.aspx.vb" Inherits="galnetix.OofGalPage" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
    <telerik:RadAjaxPanel ID="myPanel" runat="server">
    <telerik:RadLabel ID="lblInfo" runat="server" />
    <asp:HyperLink ID="hlBack" runat="server" NavigateUrl="default.aspx" Text="Back" />
    <h2><asp:Literal ID="ltActionHeader" runat="server" /></h2>
    <asp:Panel ID="pnlWarning" runat="server" Visible="false">
        <telerik:RadLabel ID="lblWarning" runat="server" />
        <telerik:RadButton ID="btnClose" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblClose" runat="server" Text="Close" /></ContentTemplate></telerik:RadButton>
    </asp:Panel>
    <asp:Panel ID="pnlGlobalAdressList" runat="server">
        <div><telerik:RadLabel ID="lblMe" runat="server" /></div>
        <div>
            <telerik:RadTextBox ID="tbSearchFor" runat="server" />
            <telerik:RadButton ID="btnSearch" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblSearch" runat="server" Text="Start search" /></ContentTemplate></telerik:RadButton>
            <telerik:RadNumericTextBox ID="numMaxResults" runat="server" Value="50" MinValue="1" />
        </div>
        <div><telerik:RadLabel ID="lblSearchInfo" runat="server" /></div>
        <div><telerik:RadLabel ID="RadLabel1" runat="server" Text="For a search, enter at least 2 characters and click Start search" /></div>
        <div>
            <telerik:RadButton ID="btnAccept1" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblAccept1" runat="server" Text="Apply" /></ContentTemplate></telerik:RadButton>
            <telerik:RadButton ID="btnCancelSelection1" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblCancelSelection1" runat="server" Text="Cancel" /></ContentTemplate></telerik:RadButton>
        </div>
        <div><telerik:RadLabel ID="RadLabel2" runat="server" Text="Select first, before click Apply" /> <telerik:RadButton ID="RadButton1" runat="server" Text="?" Visible="false" CausesValidation="false" /></div>
        <telerik:RadGrid ID="gvGalUser" runat="server" AutoGenerateColumns="false">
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
    </asp:Panel>
    </telerik:RadAjaxPanel>
    <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
</asp:Content>
