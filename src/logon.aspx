<%@ Page Title="Sign in" AutoEventWireup="false" CodeBehind="logon.aspx.vb" Inherits="galnetix.LogonPage" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Sign in</title></head>
<body>
    <form id="form1" runat="server">
        <asp:Label ID="lblLogin" runat="server" AssociatedControlID="txtLogin" />
        <asp:TextBox ID="txtLogin" runat="server" />
        <asp:Button ID="btnLogin" runat="server" />
        <p><asp:Label ID="lblMessage" runat="server" /></p>
    </form>
</body>
</html>
