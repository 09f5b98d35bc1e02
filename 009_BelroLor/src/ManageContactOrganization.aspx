<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ManageContactOrganization.aspx.vb" Inherits="BelroLor.ManageContactOrganization" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# strPageTitle %></title>

    <script type="text/javascript">

        // A further organisation of the contact (?ContactID&OrgNum; no OrgNum: a new one): the organisation, chosen
        // from the CRM's (OrganizationSelection.aspx) or typed, the contact's job title and address there.
        // Save (1) or save and close (2) post the form with hdnSave.
        function CmdSave(intMode) {
            var f = document.Form1;
            if (f.hdnReadonly.value == "1") return;
            f.hdnOrganization.value = f.txtOrganizationName.value;
            if (f.hdnOrganization.value == "" && f.hdnOrganizationID.value == "") { alert("Please choose an organisation."); return; }
            f.hdnSave.value = intMode;
            f.submit();
        }

        function CmdClose() {
            window.close();
        }

        function CmdSelectOrganization() {
            window.open("OrganizationSelection.aspx?updateField=txtOrganizationName&hiddenField=hdnOrganizationID", "orgselect", "width=500,height=500");
        }

        function CmdBusinessInfo() {
            window.open("businessinfo.aspx", "businessinfo", "width=520,height=460");
        }

        // The chosen country's states and provinces (CRM-Country-State.asmx).
        function CmdCountryChange() {
            var f = document.Form1, s = f.selStates, req = new XMLHttpRequest();
            req.open("GET", "CRM-Country-State.asmx/GetStatesByCountry?CountryID=" + encodeURIComponent(f.selCountries.value), false);
            req.send(null);
            s.options.length = 1;
            var rows = req.responseXML ? req.responseXML.getElementsByTagName("Table") : [];
            for (var i = 0; i < rows.length; i++) {
                var id = rows[i].getElementsByTagName("StateID")[0], n = rows[i].getElementsByTagName("StateName")[0];
                if (id && n) s.options[s.options.length] = new Option(n.textContent, id.textContent);
            }
        }

        function init() {
            var f = document.Form1;
            f.txtOrganizationName.value = f.hdnOrganization.value;
            if (f.hdnReadonly.value == "1") document.getElementById("btnSelectOrganization").disabled = true;
            if (f.hdnSave.value == "2") window.close();
        }

    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnReadonly" runat="server" value="0" />
        <input type="hidden" id="hdnOrganizationNumber" runat="server" value="0" />
        <input type="hidden" id="hdnAddressID" runat="server" />
        <input type="hidden" id="hdnSave" runat="server" />
        <input type="hidden" id="hdnContactID" runat="server" />
        <input type="hidden" id="hdnOrganizationID" runat="server" />
        <input type="hidden" id="hdnOrganization" runat="server" />
        <input type="hidden" id="hdnTabID" runat="server" />
        <input type="hidden" id="hdnGroupOwnerIDList" runat="server" />
        <input type="hidden" id="hdnEmployeeID" runat="server" />
        <input type="hidden" id="hdnOrgLevel1" runat="server" />
        <input type="hidden" id="hdnOrgLevel2" runat="server" />
        <input type="hidden" id="hdnOrgLevel3" runat="server" />
        <input type="hidden" id="hdnOrgLevel4" runat="server" />
        <input type="hidden" id="hdnAssistantName" runat="server" />
        <input type="hidden" id="hdnAssistantPhone" runat="server" />
        <input type="hidden" id="hdnManagerName" runat="server" />
        <input type="hidden" id="hdnManagerPhone" runat="server" />
        <asp:PlaceHolder ID="plc1" runat="server" />

        <table class="form-table">
            <tr><td>Organisation</td><td colspan="3"><input type="text" id="txtOrganizationName" name="txtOrganizationName" onchange="document.Form1.hdnOrganizationID.value = '';" />
                <input type="button" id="btnSelectOrganization" value="..." onclick="CmdSelectOrganization();" />
                <input type="button" value="Business information" onclick="CmdBusinessInfo();" /></td></tr>
            <tr><td>Job title</td><td><input type="text" id="txtJobTitle" runat="server" /></td>
                <td>Mailing address <input type="checkbox" id="chkMailingAddress" runat="server" /></td>
                <td>Private <input type="checkbox" id="chkPrivate" runat="server" /></td></tr>
            <tr><td>Street</td><td><input type="text" id="txtStreet1" runat="server" /></td><td>Phone</td><td><input type="text" id="txtPhone1" runat="server" /></td></tr>
            <tr><td></td><td><input type="text" id="txtStreet2" runat="server" /></td><td>Phone 2</td><td><input type="text" id="txtPhone2" runat="server" /></td></tr>
            <tr><td></td><td><input type="text" id="txtStreet3" runat="server" /></td><td>Mobile</td><td><input type="text" id="txtPhone3" runat="server" /></td></tr>
            <tr><td>City</td><td><input type="text" id="txtCity" runat="server" /></td><td>Fax</td><td><input type="text" id="txtFax1" runat="server" /></td></tr>
            <tr><td>Country</td><td><select id="selCountries" runat="server" onchange="CmdCountryChange();"></select></td><td>Fax 2</td><td><input type="text" id="txtFax2" runat="server" /></td></tr>
            <tr><td>State</td><td><select id="selStates" runat="server"></select></td><td>E-mail</td><td><input type="text" id="txtEmail1" runat="server" /></td></tr>
            <tr><td>Postcode</td><td><input type="text" id="txtPCode" runat="server" /></td><td>E-mail 2</td><td><input type="text" id="txtEmail2" runat="server" /></td></tr>
            <tr><td></td><td></td><td>E-mail 3</td><td><input type="text" id="txtEmail3" runat="server" /></td></tr>
            <tr><td>Web site</td><td><input type="text" id="txtWebSiteURL" runat="server" /></td><td>FTP site</td><td><input type="text" id="txtFTPSiteURL" runat="server" /></td></tr>
            <tr><td>Notes</td><td colspan="3"><asp:TextBox ID="txtNotes" runat="server" TextMode="MultiLine" Rows="3" Width="100%" /></td></tr>
        </table>
        <table id="tblAddress" runat="server" class="form-table">
            <tr><td>Scheduled maintenance</td><td><input type="text" id="txtDate" runat="server" /></td></tr>
            <tr><td>Instructions</td><td><asp:TextBox ID="txtInstructions" runat="server" TextMode="MultiLine" Rows="3" Width="100%" /></td></tr>
        </table>
    </form>
</body>
</html>
