<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ManageContract.aspx.vb" Inherits="BelroLor.ManageContract" %>
<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls" Assembly="BelroLor" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# strPageTitle %></title>
    <script type="text/javascript">
        // Every postback saves the contract; hdnSave 2 closes the window afterwards (close.htm).
        function CmdSave(intMode) {
            var f = document.Form1;
            if (f.hdnReadonly.value == "1") return;
            if (f.txtContractTitle.value == "") { alert("Please enter a title."); return; }
            if (f.selContact.value == "0" || f.selOrganization.value == "0") { alert("Please select a contact and an organization."); return; }
            f.selContact.disabled = false;
            f.hdnSave.value = intMode;
            f.submit();
        }
        function CmdClose() { window.close(); }
        function CmdTab(intTab) {
            document.Form1.hdnTabID.value = intTab;
            for (var i = 1; i <= 4; i++) document.getElementById("Tab" + i).style.display = (i == intTab) ? "" : "none";
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnReadonly" runat="server" value="0" />
        <input type="hidden" id="hdnTabID" runat="server" />
        <input type="hidden" id="hdnSave" runat="server" />
        <input type="hidden" id="hdnContractID" runat="server" value="0" />
        <input type="hidden" id="hdnContactID" runat="server" />
        <input type="hidden" id="hdnOrganizationID" runat="server" />
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnGroupOwnerIDList" runat="server" />
        <input type="hidden" id="hdnContractNotifyTemplateID" runat="server" />
        <input type="hidden" id="hdnRegionID" runat="server" />
        <input type="hidden" id="hdnOwnerID" runat="server" />
        <input type="hidden" id="hdnSignedByID" runat="server" />
        <asp:PlaceHolder ID="plc1" runat="server" />
        <h3><%# strPageTitle %></h3>
        <p><a href="javascript:CmdTab(1)">Contract</a> | <a href="javascript:CmdTab(2)">Clauses</a> |
           <a href="javascript:CmdTab(3)">Documents</a> | <a href="javascript:CmdTab(4)">Transactions</a></p>
        <div id="Tab1">
        <table>
            <tr><td>Title</td><td><input type="text" id="txtContractTitle" runat="server" /></td>
                <td>Start date</td><td><input type="text" id="txtStartDate" runat="server" /></td></tr>
            <tr><td>Type</td><td><select id="selContractType" runat="server"></select></td>
                <td>End date</td><td><input type="text" id="txtEndDate" runat="server" /></td></tr>
            <tr><td>Contact</td><td><select id="selContact" runat="server"></select></td>
                <td>Status</td><td><select id="selContractStatus" runat="server"></select></td></tr>
            <tr><td>Organization</td><td><select id="selOrganization" runat="server"></select></td>
                <td>Notify days before end</td><td><select id="selNotifyDays" runat="server"></select></td></tr>
            <tr><td>PO number</td><td><input type="text" id="txtPONumber" runat="server" /></td>
                <td>Owner</td><td><input type="text" id="txtOwner" runat="server" readonly="readonly" /></td></tr>
            <tr><td>Amount</td><td><input type="text" id="txtContractAmount" runat="server" /></td>
                <td>Invoice no.</td><td><input type="text" id="txtInvoiceNo" runat="server" /></td></tr>
            <tr><td>Signed by</td><td><input type="text" id="txtSignedBy" runat="server" readonly="readonly" /></td>
                <td>Reference</td><td><input type="text" id="txtContractRef" runat="server" /></td></tr>
            <tr><td>Contract no.</td><td><input type="text" id="txtContractNo" runat="server" /></td>
                <td>Monthly cost</td><td><input type="text" id="txtMonthlyCost" runat="server" /></td></tr>
            <tr><td>Review date</td><td><input type="text" id="txtReviewDate" runat="server" /> <select id="selRevNDays" runat="server"></select></td>
                <td>Current cost</td><td><input type="text" id="txtCurrentCost" runat="server" /></td></tr>
            <tr><td>Price review</td><td><input type="text" id="txtPriceRevDate" runat="server" /> <select id="selPriceRevNDays" runat="server"></select></td>
                <td>Discount</td><td><input type="text" id="txtDiscount" runat="server" /></td></tr>
            <tr><td>Insurance certificate</td><td><input type="text" id="txtInsCertDate" runat="server" /> <select id="selInsCertNDays" runat="server"></select></td></tr>
            <tr><td>Description</td><td colspan="3"><asp:TextBox ID="txtDescription" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
            <tr><td>Notes</td><td colspan="3"><asp:TextBox ID="txtNotes" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
        </table>
        </div>
        <div id="Tab2" style="display:none">
        <table>
            <tr><td>Terms</td><td><asp:TextBox ID="txtTerms" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
            <tr><td>Termination</td><td><asp:TextBox ID="txtTermination" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
            <tr><td>License</td><td><asp:TextBox ID="txtLicense" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
            <tr><td>Ownership</td><td><asp:TextBox ID="txtOwnership" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
            <tr><td>Warranty</td><td><asp:TextBox ID="txtWarranty" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
            <tr><td>Confidentiality</td><td><asp:TextBox ID="txtConfidentiality" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
            <tr><td>Indemnification</td><td><asp:TextBox ID="txtIndemnification" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
        </table>
        </div>
        <div id="Tab3" style="display:none"><bl:HtmlIframe runat="server" id="ifmDocument" width="100%" height="300" /></div>
        <div id="Tab4" style="display:none"><bl:HtmlIframe runat="server" id="ifmTransaction" width="100%" height="300" /></div>
        <bl:HtmlIframe runat="server" id="ifmForms" src="about:blank" style="display:none" />
        <bl:HtmlIframe runat="server" id="ifmSheets" src="about:blank" style="display:none" />
    </form>
</body>
</html>
