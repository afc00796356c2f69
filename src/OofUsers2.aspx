<%@ Page Title="Users" MasterPageFile="~/MasterPageLayout.Master" AutoEventWireup="false" CodeBehind="OofUsers2.aspx.vb" Inherits="galnetix.OofUsers2Page" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
    <telerik:RadAjaxPanel ID="myPanel" runat="server">
    <telerik:RadSplitter ID="RadSplitter" runat="server" Orientation="Horizontal">
        <telerik:RadPane ID="RadPane3" runat="server">
            <asp:HyperLink ID="hlBack" runat="server" NavigateUrl="OofConfig.aspx" Text="Back" />
            <div>
                <telerik:RadComboBox ID="cbNewUser" runat="server" AllowCustomText="true" AutoPostBack="true" CausesValidation="false" />
                <telerik:RadButton ID="bnAddUser" runat="server" Text="Add user" CausesValidation="false" />
            </div>
            <div>
                <telerik:RadComboBox ID="cbNewGroup" runat="server" AllowCustomText="true" CausesValidation="false" />
                <telerik:RadButton ID="bnAddGroup" runat="server" Text="Add group" CausesValidation="false" />
            </div>
        </telerik:RadPane>
        <telerik:RadSplitBar ID="RadSplitBar1" runat="server" />
        <telerik:RadPane ID="RadPane1" runat="server">
            <asp:Panel ID="pnlWarning" runat="server" Visible="false">
                <telerik:RadLabel ID="lblWarning" runat="server" />
                <telerik:RadButton ID="btnClose" runat="server" Text="Close" CausesValidation="false" />
            </asp:Panel>
            <telerik:RadGrid ID="Grid" runat="server" AutoGenerateColumns="false">
                <MasterTableView DataKeyNames="Usr_id" CommandItemDisplay="Top">
                    <Columns>
                    <telerik:GridBoundColumn DataField="Usr_id" UniqueName="Usr_id" HeaderText="Id" />
                    <telerik:GridBoundColumn DataField="Username" UniqueName="Username" HeaderText="User" />
                    <telerik:GridBoundColumn DataField="UserAlias" UniqueName="UserAlias" HeaderText="Alias" />
                    <telerik:GridBoundColumn DataField="Language" UniqueName="Language" HeaderText="Language" />
                    <telerik:GridBoundColumn DataField="ShowOnlyThisGrp" UniqueName="ShowOnlyThisGrp" HeaderText="Groups" />
                    <telerik:GridBoundColumn DataField="ShowForwardPanel" UniqueName="ShowForwardPanel" HeaderText="Forward panel" />
                    <telerik:GridBoundColumn DataField="ShowDateButton" UniqueName="ShowDateButton" HeaderText="Date button" />
                    <telerik:GridBoundColumn DataField="bUserIsAdmin" UniqueName="bUserIsAdmin" HeaderText="Admin" />
                        <telerik:GridEditCommandColumn UniqueName="MyGridEditCommandColumn" EditText="Edit" />
                        <telerik:GridButtonColumn UniqueName="MyGridDeleteCommandColumn" CommandName="Delete" Text="Delete" />
                    </Columns>
                    <EditFormSettings EditFormType="Template">
                        <FormTemplate>
                            <table>
                            <tr><td><asp:Label ID="lblUsr_id" runat="server" Text="Usr_id" /></td><td><telerik:RadTextBox ID="addUsr_id" runat="server" Text='<%# Bind("Usr_id") %>' /></td></tr>
                            <tr><td><asp:Label ID="lblUsername" runat="server" Text="Username" /></td><td><telerik:RadTextBox ID="addUsername" runat="server" Text='<%# Bind("Username") %>' /></td></tr>
                            <tr><td><asp:Label ID="lblAlias" runat="server" Text="UserAlias" /></td><td><telerik:RadTextBox ID="addUserAlias" runat="server" Text='<%# Bind("UserAlias") %>' /></td></tr>
                            <tr><td><asp:Label ID="lblLanguage" runat="server" Text="Language" /></td><td><telerik:RadTextBox ID="addLanguage" runat="server" Text='<%# Bind("Language") %>' /></td></tr>
                            <tr><td><asp:Label ID="lblGroupname" runat="server" Text="ShowOnlyThisGrp" /></td><td><telerik:RadTextBox ID="addShowOnlyThisGroup" runat="server" Text='<%# Bind("ShowOnlyThisGrp") %>' /></td></tr>
                            <tr><td><asp:Label ID="lblShowForwardPanel" runat="server" Text="ShowForwardPanel" /></td><td><telerik:RadCheckBox ID="addShowForwardPanel" runat="server" Checked='<%# Bind("ShowForwardPanel") %>' /></td></tr>
                            <tr><td><asp:Label ID="lblShowDateButton" runat="server" Text="ShowDateButton" /></td><td><telerik:RadCheckBox ID="addShowDateButton" runat="server" Checked='<%# Bind("ShowDateButton") %>' /></td></tr>
                            <tr><td><asp:Label ID="lblbUserIsAdmin" runat="server" Text="bUserIsAdmin" /></td><td><telerik:RadCheckBox ID="addbUserIsAdmin" runat="server" Checked='<%# Bind("bUserIsAdmin") %>' /></td></tr>
                            </table>
                            <telerik:RadButton ID="UpdateButton" runat="server" CommandName="Update" Text="Save" />
                            <telerik:RadButton ID="CancelButton" runat="server" CommandName="Cancel" Text="Cancel" CausesValidation="false" />
                        </FormTemplate>
                    </EditFormSettings>
                </MasterTableView>
            </telerik:RadGrid>
        </telerik:RadPane>
    </telerik:RadSplitter>
    </telerik:RadAjaxPanel>
</asp:Content>
