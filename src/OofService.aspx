<%@ Page Title="Service test" MasterPageFile="~/MasterPageLayout.Master" AutoEventWireup="false" CodeBehind="OofServicePage.aspx.vb" Inherits="galnetix.OofServicePage" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
    <telerik:RadAjaxPanel ID="myPanel" runat="server">
    <telerik:RadSplitter ID="RadSplitter" runat="server" Orientation="Horizontal">
        <telerik:RadPane ID="RadPane3" runat="server">
            <asp:HyperLink ID="hlBack" runat="server" NavigateUrl="default.aspx" Text="Back" />
            <telerik:RadButton ID="bnTest" runat="server" Text="Test" CausesValidation="false" />
            <telerik:RadButton ID="bnTestArchive" runat="server" Text="Test archive" CausesValidation="false" />
            <telerik:RadButton ID="bnTestProcessor" runat="server" Text="Test processor" CausesValidation="false" />
        </telerik:RadPane>
        <telerik:RadSplitBar ID="RadSplitBar1" runat="server" />
        <telerik:RadPane ID="RadPane1" runat="server">
            <asp:Panel ID="pnlWarning" runat="server" Visible="false">
                <telerik:RadLabel ID="lblWarning" runat="server" />
                <telerik:RadButton ID="btnClose" runat="server" Text="Close" CausesValidation="false" />
            </asp:Panel>
        </telerik:RadPane>
    </telerik:RadSplitter>
    </telerik:RadAjaxPanel>
</asp:Content>
