<%@ Page Title="Dashboard" MasterPageFile="~/MasterPageLayout.Master" AutoEventWireup="false" CodeBehind="Dashboard.aspx.vb" Inherits="galnetix.DashboardPage" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
    <telerik:RadAjaxManager ID="RadAjaxManger" runat="server" />
    <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />

    <div>
        <telerik:RadLabel ID="lblTodayWeekday" runat="server" />
        <telerik:RadLabel ID="lblTodayDay" runat="server" />
        <telerik:RadLabel ID="lblTodayDate" runat="server" />
        <telerik:RadLabel ID="lblTodayTime" runat="server" />
        <telerik:RadLabel ID="lblTodayTimeUTC" runat="server" />
    </div>

    <asp:Panel ID="pnlQuestion" runat="server" Visible="false">
        <telerik:RadLabel ID="lblQuestion" runat="server" />
        <telerik:RadButton ID="btnYes" runat="server" Text="Yes" CausesValidation="false" />
        <telerik:RadButton ID="btnNo" runat="server" Text="No" CausesValidation="false" />
    </asp:Panel>

    <asp:Panel ID="pnlWarning" runat="server" Visible="false">
        <p><asp:Literal ID="literalWarning" runat="server" /></p>
        <telerik:RadButton ID="btnClose" runat="server" Text="Close" CausesValidation="false" />
    </asp:Panel>

    <div>
        <telerik:RadLabel ID="lblTimezone1" runat="server" AssociatedControlID="CTZComboBox" />
        <telerik:RadComboBox ID="CTZComboBox" runat="server" AutoPostBack="true" CausesValidation="false" />
    </div>

    <telerik:RadGrid ID="gvAppointments" runat="server" AutoGenerateColumns="false" AllowSorting="true">
        <MasterTableView>
            <Columns>
                <telerik:GridTemplateColumn UniqueName="state" HeaderText="">
                    <ItemTemplate></ItemTemplate>
                </telerik:GridTemplateColumn>
                <telerik:GridBoundColumn DataField="name" UniqueName="name" HeaderText="User" />
                <telerik:GridBoundColumn DataField="from" UniqueName="from" HeaderText="Start date" DataFormatString="{0:d}" />
                <telerik:GridBoundColumn DataField="tfrom" UniqueName="tfrom" HeaderText="from" />
                <telerik:GridBoundColumn DataField="to" UniqueName="to" HeaderText="End date" />
                <telerik:GridBoundColumn DataField="tto" UniqueName="tto" HeaderText="to" />
                <telerik:GridBoundColumn DataField="timezone" UniqueName="timezone" HeaderText="Time zone" />
            </Columns>
        </MasterTableView>
    </telerik:RadGrid>
</asp:Content>
