<%@ Page Title="Absence series" MasterPageFile="~/MasterPageLayout.Master" AutoEventWireup="false" CodeBehind="OofActionSerie.aspx.vb" Inherits="galnetix.OofActionSeriePage" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
    <telerik:RadAjaxPanel ID="myPanel" runat="server">
    <asp:HyperLink ID="hlBack" runat="server" NavigateUrl="default.aspx" Text="Back" />
    <h2><asp:Literal ID="ltActionHeader" runat="server" /></h2>
    <telerik:RadWizard ID="RadWizard" runat="server" ActiveStepIndex="0">
        <WizardSteps>
            <telerik:RadWizardStep ID="RadWizardStep1" runat="server" Title="Step 1" />
            <telerik:RadWizardStep ID="RadWizardStep2" runat="server" Title="Step 2" />
            <telerik:RadWizardStep ID="RadWizardStep3" runat="server" Title="Step 3" />
        </WizardSteps>
    </telerik:RadWizard>

    <div>
        <telerik:RadLabel ID="lblNotes" runat="server" AssociatedControlID="cboSubject" />
        <telerik:RadComboBox ID="cboSubject" runat="server" AllowCustomText="true" />
    </div>
    <div>
        <telerik:RadCheckBox ID="jcbOOF" runat="server" AutoPostBack="true" /> <asp:Literal ID="ltjcboof" runat="server" Text="False" />
    </div>
    <asp:Panel ID="pnlScheduled" runat="server">
        <telerik:RadCheckBox ID="jcbSched" runat="server" AutoPostBack="true" /> <asp:Literal ID="ltjcbSched" runat="server" Text="False" />
    </asp:Panel>
    <asp:Panel ID="pnlDateTime" runat="server">
        <div>
            <telerik:RadLabel ID="lblFrom" runat="server" />
            <telerik:RadDatePicker ID="jsccStartDate" runat="server" /> <asp:Literal ID="ltDatePickerStartDate" runat="server" />
            <asp:Panel ID="pnlStartTime" runat="server"><telerik:RadComboBox ID="jsccStartTime" runat="server" AutoPostBack="true" CausesValidation="false" /></asp:Panel>
        </div>
        <div>
            <telerik:RadLabel ID="lblTo" runat="server" />
            <telerik:RadDatePicker ID="jsccEndDate" runat="server" /> <asp:Literal ID="ltDatePickerEndDate" runat="server" />
            <asp:Panel ID="pnlEndTime" runat="server"><telerik:RadComboBox ID="jsccEndTime" runat="server" AutoPostBack="true" CausesValidation="false" /></asp:Panel>
        </div>
    </asp:Panel>
    <asp:Panel ID="pnlSerie" runat="server">
        <telerik:RadComboBox ID="cboPattern" runat="server" />
        <telerik:RadLabel ID="lblSerieEnd" runat="server" />
        <telerik:RadDatePicker ID="jsccSerieEndDate" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlUiSwitchOnNow" runat="server">
        <telerik:RadLabel ID="lblSwitch" runat="server" />
        <telerik:RadCheckBox ID="uiSwitchOnNow" runat="server" AutoPostBack="true" />
        <asp:Panel ID="pnljsccSwitchDate" runat="server">
            <telerik:RadDatePicker ID="jsccSwitchDate" runat="server" /> <asp:Literal ID="ltDatePickerActivateDate" runat="server" />
        </asp:Panel>
        <asp:Panel ID="pnljsccSwitchTime" runat="server">
            <telerik:RadComboBox ID="jsccSwitchTime" runat="server" />
        </asp:Panel>
    </asp:Panel>
    <asp:Panel ID="pnlDatepickerError" runat="server">
        <asp:Label ID="lblDatepickerError" runat="server" />
    </asp:Panel>
    <div>
        <telerik:RadLabel ID="lblNotice" runat="server" />
        <telerik:RadTextBox ID="tbNotesXtnd" runat="server" TextMode="MultiLine" Rows="3" />
    </div>
    <div>
        <telerik:RadLabel ID="lblTimezone" runat="server" AssociatedControlID="CTZComboBox" />
        <telerik:RadComboBox ID="CTZComboBox" runat="server" />
    </div>
    <div>
        <telerik:RadLabel ID="lblTemplate" runat="server" />
        <telerik:RadTextBox ID="tbTemplate" runat="server" />
        <telerik:RadButton ID="btnGetTemplate" runat="server" Text="..." CausesValidation="false" />
    </div>
    <asp:Panel ID="pnlSelectTemplate" runat="server">
        <telerik:RadLabel ID="lblSelectTemplate" runat="server" AssociatedControlID="cboTemplates" />
        <telerik:RadComboBox ID="cboTemplates" runat="server" AutoPostBack="true" CausesValidation="false" />
        <telerik:RadButton ID="btnAcceptTemplate" runat="server" Text="OK" CausesValidation="false" />
        <telerik:RadButton ID="btnClear" runat="server" Text="Clear" CausesValidation="false" />
    </asp:Panel>

    <asp:Panel ID="pnlWarning" runat="server" Visible="false">
        <telerik:RadLabel ID="lblWarning" runat="server" />
        <telerik:RadButton ID="btnClose" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblClose" runat="server" Text="Close" /></ContentTemplate></telerik:RadButton>
    </asp:Panel>

    <asp:Panel ID="pnlQuestion" runat="server" Visible="false">
        <telerik:RadLabel ID="lblQuestion" runat="server" />
        <telerik:RadButton ID="btnYes" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblYes" runat="server" Text="Yes" /></ContentTemplate></telerik:RadButton>
        <telerik:RadButton ID="btnNo" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblNo" runat="server" Text="No" /></ContentTemplate></telerik:RadButton>
    </asp:Panel>

    <asp:Panel ID="pnlMainButtons" runat="server">
        <telerik:RadLabel ID="lblInputRequired" runat="server" />
        <telerik:RadButton ID="btnSave" runat="server"><ContentTemplate><asp:Literal ID="lblSave" runat="server" Text="Next" /></ContentTemplate></telerik:RadButton>
        <telerik:RadButton ID="btnCancel" runat="server" CausesValidation="false"><ContentTemplate><asp:Literal ID="lblCancel" runat="server" Text="Cancel" /></ContentTemplate></telerik:RadButton>
    </asp:Panel>
    </telerik:RadAjaxPanel>
    <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
    <telerik:RadCodeBlock runat="server">
        <script type="text/javascript">
            // Before the step is posted: no end before the start, no switch date after the start, and a
            // switch date more than 5 days before the start only when confirmed.
            (function (save) {
                var day = function (id) { var input = document.querySelector("input[id$=_" + id + "]"); return input && input.value ? Date.parse(input.value) : NaN; };
                if (save) save.addEventListener("click", function (e) {
                    var start = day("jsccStartDate"), end = day("jsccEndDate"), switchDate = day("jsccSwitchDate");
                    if (end < start) { alert("<%= HttpUtility.JavaScriptStringEncode(sStartDateAfterEndDate) %>"); e.preventDefault(); }
                    else if (switchDate > start) { alert("<%= HttpUtility.JavaScriptStringEncode(sSwitchDateAfterStart) %>"); e.preventDefault(); }
                    else if (start - switchDate > 5 * 86400000 && !confirm("<%= HttpUtility.JavaScriptStringEncode(sSwitchDateTooEarly) %>")) e.preventDefault();
                });
            })(document.querySelector("[id$=_btnSave]"));
        </script>
    </telerik:RadCodeBlock>
</asp:Content>
