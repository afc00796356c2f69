<%@ Page Title="Subjects" MasterPageFile="~/MasterPageLayout.Master" AutoEventWireup="false" CodeBehind="OoFSubjectPage.aspx.vb" Inherits="galnetix.OoFSubjectPage" %>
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
            <telerik:RadGrid ID="Grid" runat="server" AutoGenerateColumns="false">
                <MasterTableView DataKeyNames="Subject">
                    <Columns>
                        <telerik:GridBoundColumn DataField="Subject" UniqueName="Subject" HeaderText="Subject" />
                        <telerik:GridBoundColumn DataField="Category" UniqueName="Category" HeaderText="Category" />
                        <telerik:GridEditCommandColumn UniqueName="MyGridEditCommandColumn" EditText="Edit" />
                        <telerik:GridButtonColumn UniqueName="MyGridDeleteCommandColumn" CommandName="Delete" Text="Delete" />
                    </Columns>
                    <EditFormSettings EditFormType="Template">
                        <FormTemplate>
                            <table>
                                <tr><td><asp:Label ID="SubjectLabel" runat="server" Text="Subject" /></td><td><telerik:RadComboBox ID="SubjectComboBox" runat="server" AllowCustomText="true" /></td></tr>
                                <tr><td><asp:Label ID="CategoryLabel" runat="server" Text="Category" /></td><td><telerik:RadComboBox ID="CategoryComboBox" runat="server" AllowCustomText="true" /></td></tr>
                            </table>
                            <telerik:RadButton ID="UpdateButton" runat="server" CommandName="Update" Text="Save" />
                            <telerik:RadButton ID="CancelButton" runat="server" CommandName="Cancel" Text="Cancel" CausesValidation="false" />
                        </FormTemplate>
                    </EditFormSettings>
                </MasterTableView>
            </telerik:RadGrid>
            <div>
                <asp:Label ID="DefLabel" runat="server" Text="Default subject" AssociatedControlID="cboDefaultSubject" />
                <telerik:RadComboBox ID="cboDefaultSubject" runat="server" AllowCustomText="true" />
                <telerik:RadButton ID="bnDefaultOK" runat="server" Text="OK" CausesValidation="false" />
            </div>
        </telerik:RadPane>
    </telerik:RadSplitter>
</asp:Content>
