<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CRMSecProfile.aspx.vb" Inherits="BelroLor.CRMSecProfile" %>
<%-- A CRM security profile's name and description ("New Profile" adds one with no rights); Save is for administrators
     only, and closes the pop-up (close.htm). The rights are set in crmsecprofile_settings.aspx. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>CRM security profile</title>
</head>
<body>
    <form id="Form1" runat="server">
        <table>
            <tr><td>Profile</td><td><asp:DropDownList ID="lstSecProfiles" runat="server" onchange="cmdProfileChanged(this);" /></td></tr>
            <tr><td>Name</td><td><asp:TextBox ID="txtProfileName" runat="server" MaxLength="255" Columns="50" /></td></tr>
            <tr><td>Description</td><td><asp:TextBox ID="txtProfileDesc" runat="server" TextMode="MultiLine" Rows="4" Columns="50" /></td></tr>
        </table>
        <asp:Button ID="btnUpdate" runat="server" Text="Save" OnClick="Update_Click" />
        <input type="button" value="Close" onclick="window.close();" />
    </form>
    <script type="text/javascript">
        <%= strJS1 %>
        // Fills name and description from the chosen profile (the list's n-th entry after "New Profile").
        function cmdProfileChanged(lst) {
            var f = document.Form1;
            var i = lst.selectedIndex;
            f.txtProfileName.value = (i > 0) ? lst.options[i].text : "";
            f.txtProfileDesc.value = (i > 0 && spDesc[i]) ? spDesc[i] : "";
        }
    </script>
</body>
</html>
