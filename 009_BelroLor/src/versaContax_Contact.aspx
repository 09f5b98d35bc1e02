<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="versaContax_Contact.aspx.vb" Inherits="BelroLor.versaContax_Contact" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Contact</title>

    <script type="text/javascript">

        // Update posts the form: the contact (tbl_Contacts) is saved and the window closes (close.htm).
        function cmdUpdate() {
            var f = document.Form1;
            if (f.txtLast.value == "" && f.txtFirst.value == "") { alert("Enter the contact's name."); return; }
            f.submit();
        }

        function cmdCancel() {
            window.close();
        }

    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtCompanyID" runat="server" />
        <input type="hidden" id="txtContactID" runat="server" />
        <input type="hidden" id="txtRecNum" runat="server" />
        <input type="hidden" id="hdnContactMode" runat="server" />
        <table class="form-table">
            <tr><td>Title</td><td><asp:DropDownList ID="lstTitle" runat="server" /></td>
                <td>Company</td><td><asp:TextBox ID="txtCompany" runat="server" /></td></tr>
            <tr><td>First name</td><td><asp:TextBox ID="txtFirst" runat="server" /></td>
                <td>Job title</td><td><asp:TextBox ID="txtPosition" runat="server" /></td></tr>
            <tr><td>Middle name</td><td><asp:TextBox ID="txtMiddle" runat="server" /></td>
                <td>Division</td><td><asp:TextBox ID="txtDivision" runat="server" /></td></tr>
            <tr><td>Surname</td><td><asp:TextBox ID="txtLast" runat="server" /></td>
                <td>Department</td><td><asp:TextBox ID="txtDepartment" runat="server" /></td></tr>
            <tr><td>Known as</td><td><asp:TextBox ID="txtKnownAs" runat="server" /></td>
                <td>Location</td><td><asp:TextBox ID="txtLocation" runat="server" /></td></tr>
            <tr><td>Phone</td><td><asp:TextBox ID="txtPhone" runat="server" /></td>
                <td>Computer</td><td><asp:TextBox ID="txtComputer" runat="server" /></td></tr>
            <tr><td>Fax</td><td><asp:TextBox ID="txtFax" runat="server" /></td>
                <td>Username</td><td><asp:TextBox ID="txtUsername" runat="server" /></td></tr>
            <tr><td>Mobile</td><td><asp:TextBox ID="txtMobile" runat="server" /></td>
                <td>SLA</td><td><asp:DropDownList ID="lstTCustom1" runat="server" /></td></tr>
            <tr><td>E-mail</td><td><asp:TextBox ID="txtEmail" runat="server" /></td><td></td><td></td></tr>
            <tr><td>Site</td><td><asp:TextBox ID="txtSite" runat="server" /></td><td>Street</td><td><asp:TextBox ID="txtStreet" runat="server" /></td></tr>
            <tr><td>City</td><td><asp:TextBox ID="txtCity" runat="server" /></td><td>State</td><td><asp:TextBox ID="txtState" runat="server" /></td></tr>
            <tr><td>Postcode</td><td><asp:TextBox ID="txtPostcode" runat="server" /></td><td>Country</td><td><asp:TextBox ID="txtCountry" runat="server" /></td></tr>
            <tr><td>Notes</td><td colspan="3"><asp:TextBox ID="txtNotes" runat="server" TextMode="MultiLine" Rows="4" Width="100%" /></td></tr>
        </table>
        <div class="toolbar">
            <input type="button" id="btnUpdate" runat="server" value="Update" onclick="cmdUpdate();" />
            <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="cmdCancel();" />
        </div>
    </form>
</body>
</html>
