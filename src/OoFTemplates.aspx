<%@ Page Title="Templates" MasterPageFile="~/MasterPageLayout.Master" AutoEventWireup="false" CodeBehind="OoFTemplatesPage.aspx.vb" Inherits="galnetix.OoFTemplatesPage" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
    <telerik:RadWindowManager ID="RadWindowManager1" runat="server" />
    <telerik:RadSplitter ID="RadSplitter" runat="server" Orientation="Horizontal">
        <telerik:RadPane ID="RadPane3" runat="server">
            <asp:HyperLink ID="hlBack" runat="server" NavigateUrl="OofConfig.aspx" Text="Back" />
            <telerik:RadLinkButton ID="AddButton" runat="server" Text="Add" NavigateUrl="disclaimereditor.aspx?oofName=" />
        </telerik:RadPane>
        <telerik:RadSplitBar ID="RadSplitBar1" runat="server" />
        <telerik:RadPane ID="RadPane1" runat="server">
            <asp:ObjectDataSource ID="ObjectDataSource" runat="server" TypeName="galnetix.OoFTemplateService" SelectMethod="GetTemplates" />
            <telerik:RadGrid ID="Grid" runat="server" AutoGenerateColumns="false" DataSourceID="ObjectDataSource">
                <MasterTableView DataKeyNames="File">
                    <Columns>
                        <telerik:GridBoundColumn DataField="File" UniqueName="File" HeaderText="Name" />
                        <telerik:GridBoundColumn DataField="Description" UniqueName="Description" HeaderText="Description" />
                        <telerik:GridEditCommandColumn UniqueName="MyGridEditCommandColumn" EditText="Edit" />
                        <telerik:GridButtonColumn UniqueName="MyGridDeleteCommandColumn" CommandName="Delete" Text="Delete" />
                        <telerik:GridButtonColumn UniqueName="SelectColumn" CommandName="Select" Text="Preview" />
                    </Columns>
                </MasterTableView>
            </telerik:RadGrid>
        </telerik:RadPane>
        <telerik:RadSplitBar ID="RadSplitBar" runat="server" />
        <telerik:RadPane ID="RadPane2" runat="server">
            <asp:Panel ID="PreviewPanel" runat="server" Visible="false">
                <asp:HiddenField ID="FileHiddenField" runat="server" />
                <div><asp:TextBox ID="DescriptionTextBox" runat="server" ReadOnly="true" /></div>
                <asp:Panel ID="BodyWarningPanel" runat="server">
                    <asp:Literal ID="BodyWarningLiteral" runat="server" />
                </asp:Panel>
                <div><asp:TextBox ID="BodyTextBox" runat="server" TextMode="MultiLine" Rows="15" Columns="80" ReadOnly="true" /></div>
            </asp:Panel>
        </telerik:RadPane>
    </telerik:RadSplitter>
    <telerik:RadWindow ID="NewNameWindow" runat="server" Title="Rename">
        <ContentTemplate>
            <asp:HiddenField ID="OldNameHidden" runat="server" />
            <telerik:RadTextBox ID="NewNameTextBox" runat="server" />
            <telerik:RadButton ID="NewNameOkButton" runat="server" Text="OK" />
            <telerik:RadButton ID="NewNameCancelButton" runat="server" Text="Cancel" CausesValidation="false" />
        </ContentTemplate>
    </telerik:RadWindow>
</asp:Content>
