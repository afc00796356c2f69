<%@ Page Title="Template editor" MasterPageFile="~/MasterPageLayout.Master" AutoEventWireup="false" CodeBehind="OOTemplates.aspx.vb" Inherits="galnetix.DisclaimerEditor" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
    <h2><asp:Literal ID="PageHeaderLiteral" runat="server" /></h2>
    <div>
        <asp:TextBox ID="NameTextBox" runat="server" />
        <asp:RequiredFieldValidator ID="NameRequiredFieldValidator" runat="server" ControlToValidate="NameTextBox" Display="Dynamic" Text="*" />
    </div>
    <div>
        <asp:Literal ID="LiteralInsertuserdata" runat="server" />
        <telerik:RadComboBox ID="RadComboBox1" runat="server" />
        <telerik:RadComboBox ID="RadComboBox2" runat="server" />
    </div>
    <asp:Panel ID="pnlInfoOnNewDisclaimer" runat="server">
        <p><asp:Literal ID="LiteralInfoOnNewDisclaimer" runat="server" /></p>
    </asp:Panel>
    <asp:Panel ID="BodyWarningPanel" runat="server" Visible="false">
        <asp:Literal ID="BodyWarningLiteral" runat="server" />
    </asp:Panel>
    <div><asp:TextBox ID="BodyTextBox" runat="server" TextMode="MultiLine" Rows="15" Columns="80" /></div>
    <div>
        <telerik:RadButton ID="SaveButton" runat="server" Text="Save" />
        <telerik:RadButton ID="CancelButton" runat="server" Text="Cancel" CausesValidation="false" />
        <telerik:RadButton ID="SourceButton" runat="server" Text="Source" ButtonType="ToggleButton" ToggleType="CheckBox" AutoPostBack="true" CausesValidation="false" />
        <telerik:RadButton ID="bnConvert" runat="server" Text="Convert HTM - TXT" CausesValidation="false" />
        <telerik:RadButton ID="StandardTextButton" runat="server" Text="Standard text" CausesValidation="false" />
    </div>
    <div><asp:TextBox ID="tbText" runat="server" TextMode="MultiLine" Rows="10" Columns="80" /></div>
    <script>
        // A variable picked in either AutoText list (index 0 is the list's label) is put into the body at the caret.
        document.querySelectorAll('[id$="RadComboBox1_Input"], [id$="RadComboBox2_Input"]').forEach(function (list) {
            list.addEventListener('change', function () {
                var body = document.querySelector('[id$="BodyTextBox"]'), at = body.selectionStart;
                if (list.selectedIndex < 1) return;
                body.value = body.value.slice(0, at) + list.options[list.selectedIndex].text.trim() + body.value.slice(body.selectionEnd);
                list.selectedIndex = 0;
            });
        });
    </script>
</asp:Content>
