<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crm_Address_Manage.aspx.vb" Inherits="BelroLor.ManageAddress" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# strPageTitle %></title>
    <script type="text/javascript">
        // Save (1) or save and close (2): any numeric hdnSave makes the postback save the address.
        function CmdSave(intMode) {
            var f = document.Form1;
            if (f.hdnReadonly.value == "1") return;
            if (f.selAddressType.selectedIndex < 1) { alert("Please select an address type."); return; }
            f.hdnSave.value = intMode;
            f.submit();
        }
        function CmdClose() { window.close(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnReadonly" runat="server" value="0" />
        <input type="hidden" id="hdnSave" runat="server" />
        <input type="hidden" id="hdnParentID" runat="server" />
        <input type="hidden" id="hdnParentTypeID" runat="server" />
        <input type="hidden" id="hdnAddressNumber" runat="server" value="0" />
        <input type="hidden" id="hdnGroupOwnerIDList" runat="server" />
        <input type="hidden" id="hdnTabID" runat="server" />
        <asp:PlaceHolder ID="plc1" runat="server" />
        <h3><%# strPageTitle %></h3>
        <table>
            <tr><td>Name</td><td><input type="text" id="txtAddressName" runat="server" /></td>
                <td>Type</td><td><asp:DropDownList ID="selAddressType" runat="server" /></td></tr>
            <tr><td></td><td><label><input type="checkbox" id="chkMailingAddress" runat="server" /> Mailing address</label>
                <label><input type="checkbox" id="chkPrivate" runat="server" /> Private</label></td></tr>
            <tr><td>Street</td><td><input type="text" id="txtStreet1" runat="server" /></td>
                <td><asp:Label ID="lblPhone1" runat="server" /></td><td><input type="text" id="txtPhone1" runat="server" /></td></tr>
            <tr><td></td><td><input type="text" id="txtStreet2" runat="server" /></td>
                <td><asp:Label ID="lblPhone2" runat="server" /></td><td><input type="text" id="txtPhone2" runat="server" /></td></tr>
            <tr><td></td><td><input type="text" id="txtStreet3" runat="server" /></td>
                <td><asp:Label ID="lblPhone3" runat="server" /></td><td><input type="text" id="txtPhone3" runat="server" /></td></tr>
            <tr><td>City</td><td><input type="text" id="txtCity" runat="server" /></td>
                <td><asp:Label ID="lblFax1" runat="server" /></td><td><input type="text" id="txtFax1" runat="server" /></td></tr>
            <tr><td>Country</td><td><select id="selCountries" runat="server"></select></td>
                <td><asp:Label ID="lblFax2" runat="server" /></td><td><input type="text" id="txtFax2" runat="server" /></td></tr>
            <tr><td>State</td><td><select id="selStates" runat="server"></select></td>
                <td><asp:Label ID="lblEmail1" runat="server" /></td><td><input type="text" id="txtEmail1" runat="server" /></td></tr>
            <tr><td>Post code</td><td><input type="text" id="txtPCode" runat="server" /></td>
                <td><asp:Label ID="lblEmail2" runat="server" /></td><td><input type="text" id="txtEmail2" runat="server" /></td></tr>
            <tr><td></td><td></td>
                <td><asp:Label ID="lblEmail3" runat="server" /></td><td><input type="text" id="txtEmail3" runat="server" /></td></tr>
            <tr><td></td><td></td>
                <td><asp:Label ID="lblWebSiteURL" runat="server" /></td><td><input type="text" id="txtWebSiteURL" runat="server" /></td></tr>
            <tr><td></td><td></td>
                <td><asp:Label ID="lblFTPSiteURL" runat="server" /></td><td><input type="text" id="txtFTPSiteURL" runat="server" /></td></tr>
            <tr><td>Scheduled maintenance</td><td><input type="text" id="txtDate" runat="server" /></td></tr>
            <tr><td>Instructions</td><td colspan="3"><asp:TextBox ID="txtInstructions" runat="server" TextMode="MultiLine" Rows="4" Columns="60" /></td></tr>
        </table>
    </form>
    <script type="text/javascript">
        if (document.Form1.hdnSave.value == "2") window.close();
    </script>
</body>
</html>
