<%@ Page Title="Groups" MasterPageFile="~/MasterPageLayout.Master" AutoEventWireup="false" CodeBehind="OoFGroupsPage.aspx.vb" Inherits="galnetix.OoFGroupsPage" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
    <telerik:RadAjaxManager ID="RadAjaxManger" runat="server" />
    <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
    <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel2" runat="server" />
    <telerik:RadSplitter ID="RadSplitter" runat="server" Orientation="Horizontal">
        <telerik:RadPane ID="RadPane3" runat="server">
            <asp:HyperLink ID="hlBack" runat="server" NavigateUrl="OofConfig.aspx" Text="Back" />
            <telerik:RadButton ID="AddButton" runat="server" Text="Add" CausesValidation="false" />
        </telerik:RadPane>
        <telerik:RadSplitBar ID="RadSplitBar1" runat="server" />
        <telerik:RadPane ID="RadPane1" runat="server">
            <p><asp:Literal ID="Literal1" runat="server" Text="Group" /> /
            <asp:Literal ID="Literal2" runat="server" Text="Priority" /> /
            <asp:Literal ID="Literal3" runat="server" Text="Template" /></p>
            <telerik:RadGrid ID="Grid" runat="server" AutoGenerateColumns="false">
                <MasterTableView DataKeyNames="Groupname">
                    <Columns>
                        <telerik:GridBoundColumn DataField="Groupname" UniqueName="GroupName" HeaderText="Group" />
                        <telerik:GridBoundColumn DataField="Priority" UniqueName="Priority" HeaderText="Priority" />
                        <telerik:GridBoundColumn DataField="OOFTemplate" UniqueName="OOFTemplate" HeaderText="Template" />
                        <telerik:GridBoundColumn DataField="openEnd" UniqueName="openEnd" HeaderText="Open end" />
                        <telerik:GridEditCommandColumn UniqueName="MyGridEditCommandColumn" EditText="Edit" />
                        <telerik:GridButtonColumn UniqueName="MyGridDeleteCommandColumn" CommandName="Delete" Text="Delete" />
                    </Columns>
                    <EditFormSettings EditFormType="Template">
                        <FormTemplate>
                            <table>
                                <tr><td>Group</td><td><telerik:RadComboBox ID="VariableComboBox" runat="server" AllowCustomText="true" /></td></tr>
                                <tr><td>Priority</td><td><telerik:RadComboBox ID="SearchForComboBox" runat="server" AllowCustomText="true" /></td></tr>
                                <tr><td>Template</td><td><telerik:RadComboBox ID="ReplaceWithComboBox" runat="server" AllowCustomText="true" /></td></tr>
                                <tr><td></td><td><telerik:RadCheckBox ID="openEndCheckBox" runat="server" Text="Open end" /></td></tr>
                            </table>
                            <telerik:RadButton ID="UpdateButton" runat="server" CommandName="Update" Text="Save" />
                            <telerik:RadButton ID="CancelButton" runat="server" CommandName="Cancel" Text="Cancel" CausesValidation="false" />
                        </FormTemplate>
                    </EditFormSettings>
                </MasterTableView>
            </telerik:RadGrid>
        </telerik:RadPane>
    </telerik:RadSplitter>
</asp:Content>
