<%@ Page Title="Overview" MasterPageFile="~/MasterPageLayout.Master" AutoEventWireup="false" CodeBehind="default.aspx.vb" Inherits="galnetix.DefaultPage" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
    <telerik:RadCodeBlock ID="RadCodeBlock1" runat="server">
        <script type="text/javascript">
            // Context menu of a row: showPreview takes up the row's absence and names the page to open.
            function ContextMenu_ItemClicked(sender, args) {
                var id = args.get_targetElement().getAttribute("data-ItemID");
                if (id) PageMethods.showPreview(id, ["DisplayPreview", "SetDate", "EditItem"][args.get_item().get_index()], function (answer) {
                    location.href = answer.split("URL: ").pop();
                });
            }
        </script>
    </telerik:RadCodeBlock>
    <telerik:RadAjaxManager ID="RadAjaxManger1" runat="server" />
    <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />

    <asp:Panel ID="pnlInfoSetOnly" runat="server" Visible="false">
        <p><asp:Literal ID="literalInfoSetOnly" runat="server" /></p>
        <telerik:RadButton ID="bnCloseSetOnlyInfo" runat="server" CausesValidation="false">
            <ContentTemplate><asp:Literal ID="lblCloseSetOnly" runat="server" Text="Close" /></ContentTemplate>
        </telerik:RadButton>
    </asp:Panel>

    <asp:Panel ID="pnlOofState" runat="server">
        <div>
            <telerik:RadLabel ID="lblTodayWeekday" runat="server" />
            <telerik:RadLabel ID="lblTodayDay" runat="server" />
            <telerik:RadLabel ID="lblTodayDate" runat="server" />
            <telerik:RadLabel ID="lblTodayTime" runat="server" />
            <telerik:RadLabel ID="lblTodayTimeUTC" runat="server" />
        </div>
        <div>
            <telerik:RadButton ID="rbOoFDisabled" runat="server" ButtonType="ToggleButton" ToggleType="Radio" GroupName="OofState" Text="In office" />
            <telerik:RadButton ID="rbOoFEnabled" runat="server" ButtonType="ToggleButton" ToggleType="Radio" GroupName="OofState" Text="Out of office" />
        </div>
        <asp:Panel ID="pnlScheduled" runat="server">
            <telerik:RadCheckBox ID="cbScheduled" runat="server" Enabled="false" />
        </asp:Panel>
        <asp:Panel ID="pnlDateTime" runat="server" Visible="false">
            <telerik:RadLabel ID="lblFrom" runat="server" AssociatedControlID="tbStartDate" />
            <telerik:RadTextBox ID="tbStartDate" runat="server" ReadOnly="true" />
            <telerik:RadLabel ID="lblTo" runat="server" AssociatedControlID="tbEndDate" />
            <telerik:RadTextBox ID="tbEndDate" runat="server" ReadOnly="true" />
        </asp:Panel>
        <asp:Panel ID="pnlForward" runat="server" Visible="false">
            <telerik:RadLabel ID="lblForward" runat="server" />
            <telerik:RadLabel ID="lblForwardInfo" runat="server" />
        </asp:Panel>
    </asp:Panel>

    <asp:Panel ID="pnlUserButtons" runat="server">
        <telerik:RadButton ID="btnDetails" runat="server" CausesValidation="false">
            <ContentTemplate><asp:Literal ID="lblDetails" runat="server" Text="Details" /></ContentTemplate>
        </telerik:RadButton>
        <telerik:RadButton ID="btnDeactivate" runat="server" CausesValidation="false">
            <ContentTemplate><asp:Literal ID="lblDeactivate" runat="server" Text="In office" /></ContentTemplate>
        </telerik:RadButton>
        <telerik:RadButton ID="rbBackToMe" runat="server" Text="Back to me" CausesValidation="false" />
    </asp:Panel>

    <asp:Panel ID="pnlWarning" runat="server" Visible="false">
        <p><asp:Literal ID="literalWarning" runat="server" /></p>
        <telerik:RadButton ID="btnClose" runat="server" CausesValidation="false">
            <ContentTemplate><asp:Literal ID="lblClose" runat="server" Text="Close" /></ContentTemplate>
        </telerik:RadButton>
    </asp:Panel>

    <asp:Panel ID="pnlQuestion" runat="server" Visible="false">
        <p><asp:Literal ID="literalQuestion" runat="server" /></p>
        <telerik:RadButton ID="btnYes" runat="server" CausesValidation="false">
            <ContentTemplate><asp:Literal ID="lblYes" runat="server" Text="Yes" /></ContentTemplate>
        </telerik:RadButton>
        <telerik:RadButton ID="btnNo" runat="server" CausesValidation="false">
            <ContentTemplate><asp:Literal ID="lblNo" runat="server" Text="No" /></ContentTemplate>
        </telerik:RadButton>
    </asp:Panel>

    <asp:Panel ID="pnlMainButtons" runat="server">
        <telerik:RadButton ID="rbAdmin" runat="server" Text="Admin view" CausesValidation="false" />
        <telerik:RadButton ID="rbUser" runat="server" Text="User view" CausesValidation="false" />
        <telerik:RadButton ID="btnNew" runat="server" CausesValidation="false">
            <ContentTemplate><asp:Literal ID="lblNew" runat="server" Text="New" /></ContentTemplate>
        </telerik:RadButton>
        <telerik:RadButton ID="btnNewSerie" runat="server" CausesValidation="false">
            <ContentTemplate><asp:Literal ID="lblNewSerie" runat="server" Text="New series" /></ContentTemplate>
        </telerik:RadButton>
    </asp:Panel>

    <div>
        <telerik:RadLabel ID="lblTimezone1" runat="server" AssociatedControlID="CTZComboBox" />
        <telerik:RadComboBox ID="CTZComboBox" runat="server" AutoPostBack="true" CausesValidation="false" />
    </div>

    <telerik:RadGrid ID="gvAppointments" runat="server" AutoGenerateColumns="false" AllowSorting="true">
        <MasterTableView DataKeyNames="ItemID" ClientDataKeyNames="ItemID">
            <Columns>
                <telerik:GridBoundColumn DataField="notes" UniqueName="Notes" HeaderText="Subject" />
                <telerik:GridBoundColumn DataField="from" UniqueName="from" HeaderText="Start date" DataFormatString="{0:d}" />
                <telerik:GridBoundColumn DataField="tfrom" UniqueName="tfrom" HeaderText="from" />
                <telerik:GridBoundColumn DataField="to" UniqueName="to" HeaderText="End date" DataFormatString="{0:d}" />
                <telerik:GridBoundColumn DataField="tto" UniqueName="tto" HeaderText="to" />
                <telerik:GridBoundColumn DataField="forwardInfoOnly" UniqueName="forwardInfoOnly" HeaderText="Info" />
                <telerik:GridBoundColumn DataField="forward" UniqueName="forward" HeaderText="Forward" />
                <telerik:GridBoundColumn DataField="account" UniqueName="account" HeaderText="Account" />
                <telerik:GridBoundColumn DataField="timezone" UniqueName="timezone" HeaderText="Time zone" />
                <telerik:GridButtonColumn UniqueName="MyGridEditCommandColumn" CommandName="EditAppointment" Text="Edit" />
                <telerik:GridButtonColumn UniqueName="MyGridDeleteCommandColumn" CommandName="DeleteAppointment" Text="Delete" />
                <telerik:GridButtonColumn UniqueName="SelectColumn" CommandName="Select" Text="Select" />
            </Columns>
        </MasterTableView>
    </telerik:RadGrid>

    <telerik:RadContextMenu ID="ContextMenu" runat="server" OnClientItemClicked="ContextMenu_ItemClicked">
        <Targets>
            <telerik:ContextMenuTagNameTarget TagName="tr" />
        </Targets>
        <Items>
            <telerik:RadMenuItem Text="Show message" Value="Preview" />
            <telerik:RadMenuItem Text="Set out of office" Value="SetOOF" />
            <telerik:RadMenuItem Text="Edit" Value="Edit" />
        </Items>
    </telerik:RadContextMenu>
</asp:Content>
