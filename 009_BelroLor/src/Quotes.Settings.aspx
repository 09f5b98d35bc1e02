<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Quotes.Settings.aspx.vb" Inherits="BelroLor.QuoteSettings" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Quote settings</title>
    <script type="text/javascript">
        // The defaults of every quote (QuoteID 0): the sender's address, organisation number, phone, e-mail,
        // currency, days valid and footer text, saved by hdnSaveClose "True"; header and footer images uploaded
        // by their own buttons. The state typed is kept in hdnStateName.
        function CmdSave() {
            var f = document.form1;
            f.hdnStateName.value = f.selStates.selectedIndex > 0 ? f.selStates.options[f.selStates.selectedIndex].text : f.hdnSetState.value;
            f.hdnSaveClose.value = "True";
            f.submit();
        }
    </script>
</head>
<body>
    <form id="form1" runat="server" enctype="multipart/form-data">
        <input type="hidden" id="hdnStateName" runat="server" />
        <input type="hidden" id="hdnSetState" runat="server" />
        <input type="hidden" id="hdnSaveClose" runat="server" />
        <asp:PlaceHolder ID="plc1" runat="server" />
        <p><input type="button" value="Save" onclick="CmdSave();" /></p>
        <h3><asp:Label ID="lblDefaultAddress" runat="server" Text="Default address" /></h3>
        <table>
            <tr><td><asp:Label ID="lblAddressName" runat="server" Text="Address name" /></td><td><asp:TextBox ID="txtAddressName" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblAddressType" runat="server" Text="Type" /></td><td><asp:DropDownList ID="ddlAddressType" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblName" runat="server" Text="Name" /></td><td><asp:TextBox ID="txtName" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblAddress" runat="server" Text="Address" /></td><td><asp:TextBox ID="txtAddress" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblAddress2" runat="server" Text="" /></td><td><asp:TextBox ID="txtAddress2" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCity" runat="server" Text="City" /></td><td><asp:TextBox ID="txtCity" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCountry" runat="server" Text="Country" /></td><td><select id="selCountries" runat="server"></select></td></tr>
            <tr><td><asp:Label ID="lblState" runat="server" Text="State" /></td><td><select id="selStates" runat="server"><option value="0"></option></select></td></tr>
            <tr><td><asp:Label ID="lblZip" runat="server" Text="Post code" /></td><td><asp:TextBox ID="txtZip" runat="server" /></td></tr>
        </table>
        <h3><asp:Label ID="Label1" runat="server" Text="Details" /></h3>
        <table>
            <tr><td><asp:Label ID="lblOrganisationNumber" runat="server" Text="Organisation no." /></td><td><asp:TextBox ID="txtOrganisationNumber" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblPhone" runat="server" Text="Phone" /></td><td><asp:TextBox ID="txtPhone" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblEmail" runat="server" Text="E-mail" /></td><td><asp:TextBox ID="txtEmail" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblCurrency" runat="server" Text="Currency" /></td><td><asp:DropDownList ID="ddlCurrency" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblValidFor" runat="server" Text="Valid for (days)" /></td><td><asp:TextBox ID="txtValidFor" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblAddHeader" runat="server" Text="Header image" /></td>
                <td><input type="file" id="txtHeaderFileName" runat="server" /> <asp:Button ID="btnAddHeaderImg" runat="server" Text="Upload" OnClick="btnAddHeaderImg_Click" /> <span id="lblDefaultHeaderFileName" runat="server"></span></td></tr>
            <tr><td><asp:Label ID="lblAddFooter" runat="server" Text="Footer image" /></td>
                <td><input type="file" id="txtFooterFileName" runat="server" /> <asp:Button ID="btnAddFooterImg" runat="server" Text="Upload" OnClick="btnAddFooterImg_Click" /> <span id="lblDefaultFooterFileName" runat="server"></span></td></tr>
            <tr><td><asp:Label ID="lblAddFooterText" runat="server" Text="Footer text" /></td><td><asp:TextBox ID="txtAddFooterText" runat="server" TextMode="MultiLine" Rows="4" Columns="60" /></td></tr>
        </table>
    </form>
</body>
</html>
