<%@ Control AutoEventWireup="false" CodeBehind="FlashMessage.ascx.vb" Inherits="galnetix.FlashMessage" %>
<asp:Label ID="lblFlash" runat="server" />
