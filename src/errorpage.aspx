<%@ Page Title="Error" MasterPageFile="~/MasterPageLayout.Master" AutoEventWireup="false" CodeBehind="errorpage.aspx.vb" Inherits="galnetix.errorpage" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
    <h2><asp:Literal ID="lblHeader" runat="server" Text="Error" /></h2>
    <p><asp:Literal ID="lblErrorRaised" runat="server" Text="An error has raised" /></p>
    <asp:Panel ID="formSave" runat="server">
        <p><asp:Literal ID="lblSavePwd" runat="server" Text="Please type in password for mailbox and save" /></p>
        <asp:Panel ID="pnlPassword" runat="server">
            <telerik:RadTextBox ID="txtPwd" runat="server" TextMode="Password" />
            <asp:RegularExpressionValidator ID="PasswordFieldValidator" runat="server" ControlToValidate="txtPwd" ValidationExpression=".+" Text="*" Display="Dynamic" />
            <telerik:RadButton ID="btnSave" runat="server" Text="Save" />
        </asp:Panel>
    </asp:Panel>
    <asp:Panel ID="formCopyMessage" runat="server">
        <p><asp:Literal ID="lblCopyMessage" runat="server" Text="Please copy this message and send it to your IT-Desk /Administrator for help" /></p>
        <asp:Panel ID="PanelErrorMessage" runat="server">
            <telerik:RadTextBox ID="msgExceptionString" runat="server" TextMode="MultiLine" Rows="6" Columns="80" ReadOnly="true" />
        </asp:Panel>
        <telerik:RadButton ID="btnCopy" runat="server" Text="Copy" CausesValidation="false" />
    </asp:Panel>
    <p><asp:Literal ID="lblCopyright" runat="server" /></p>
</asp:Content>
