<%@ Page Title="About" MasterPageFile="~/MasterPageLayout.Master" AutoEventWireup="false" CodeBehind="About.aspx.vb" Inherits="galnetix.About" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
    <h2><asp:Literal ID="ltActionHeader" runat="server" Text="About" /></h2>
    <asp:Image ID="Image1" runat="server" Visible="false" />
    <p><asp:Label ID="lblVersion" runat="server" /></p>
    <p><asp:Label ID="lblCopyRight" runat="server" /></p>
    <asp:Panel ID="pnlMainButtons" runat="server">
        <telerik:RadButton ID="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
    </asp:Panel>
</asp:Content>
