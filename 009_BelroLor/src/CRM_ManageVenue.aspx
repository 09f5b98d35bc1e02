<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CRM_ManageVenue.aspx.vb" Inherits="BelroLor.ManageVenue" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# _strPageTitle %></title>
    <script type="text/javascript">
        // Every postback saves the venue and its address; hdnSave 2 closes the window afterwards.
        function CmdSave(intMode) {
            var f = document.Form1;
            if (f.hdnReadonly.value == "1") return;
            if (f.txtVenueName1.value == "") { alert("Please enter a name."); return; }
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
        <input type="hidden" id="hdnVenueID" runat="server" />
        <input type="hidden" id="hdnAddressID" runat="server" />
        <input type="hidden" id="hdnTabID" runat="server" />
        <input type="hidden" id="hdnGroupOwnerIDList" runat="server" />
        <asp:PlaceHolder ID="plc1" runat="server" />
        <h3><%# _strPageTitle %></h3>
        <div id="ContentsLayer1" runat="server">
        <table>
            <tr><td>Name</td><td><input type="text" id="txtVenueName1" runat="server" /></td>
                <td>Second name</td><td><input type="text" id="txtVenueName2" runat="server" /></td></tr>
            <tr><td>Location</td><td><input type="text" id="txtLocation1" runat="server" /></td>
                <td></td><td><input type="text" id="txtLocation2" runat="server" /></td></tr>
            <tr><td></td><td><input type="text" id="txtLocation3" runat="server" /></td>
                <td></td><td><input type="text" id="txtLocation4" runat="server" /></td></tr>
            <tr><td>Street</td><td><input type="text" id="txtStreet1" runat="server" /></td>
                <td>Phone</td><td><input type="text" id="txtPhone1" runat="server" /></td></tr>
            <tr><td></td><td><input type="text" id="txtStreet2" runat="server" /></td>
                <td>Phone 2</td><td><input type="text" id="txtPhone2" runat="server" /></td></tr>
            <tr><td></td><td><input type="text" id="txtStreet3" runat="server" /></td>
                <td>Phone 3</td><td><input type="text" id="txtPhone3" runat="server" /></td></tr>
            <tr><td>City</td><td><input type="text" id="txtCity" runat="server" /></td>
                <td>Fax</td><td><input type="text" id="txtFax1" runat="server" /></td></tr>
            <tr><td>Country</td><td><select id="selCountries" runat="server"></select></td>
                <td>Fax 2</td><td><input type="text" id="txtFax2" runat="server" /></td></tr>
            <tr><td>State</td><td><select id="selStates" runat="server"></select></td>
                <td>E-mail</td><td><input type="text" id="txtEmail1" runat="server" /></td></tr>
            <tr><td>Post code</td><td><input type="text" id="txtPCode" runat="server" /></td>
                <td>E-mail 2</td><td><input type="text" id="txtEmail2" runat="server" /></td></tr>
            <tr><td>Web site</td><td><input type="text" id="txtWebURL" runat="server" /></td>
                <td>FTP site</td><td><input type="text" id="txtFTP" runat="server" /></td></tr>
            <tr><td>Scheduled maintenance</td><td><input type="text" id="txtDate" runat="server" /></td>
                <td>Security group</td><td><%# strGroupOwner %></td></tr>
            <tr><td>Instructions</td><td colspan="3"><asp:TextBox ID="txtInstructions" runat="server" TextMode="MultiLine" Rows="4" Columns="60" /></td></tr>
        </table>
        </div>
    </form>
</body>
</html>
