<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="secprofile.aspx.vb" Inherits="BelroLor.secprofile" %>
<%-- Adds a help-desk security profile ("New Profile") or renames one. OK (administrators only) saves
     and closes; the rights of a profile are set on secprofile_settings.aspx. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Security profile</title>
    <script type="text/javascript">
        <%= strJS1 %>

        // Shows the chosen profile's name and description.
        function cmdProfileChange() {
            var f = document.Form1, i = f.lstSecProfiles.selectedIndex;
            f.txtProfileName.value = i > 0 ? f.lstSecProfiles.options[i].text : "";
            f.txtProfileDesc.value = i > 0 && spDesc[i] ? spDesc[i] : "";
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <div class="panel">
            <p class="headingText">Security profiles</p>
            <label for="lstSecProfiles">Profile</label>
            <asp:DropDownList ID="lstSecProfiles" runat="server" CssClass="form-control" onchange="cmdProfileChange();" />
            <label for="txtProfileName">Name</label>
            <asp:TextBox ID="txtProfileName" runat="server" CssClass="form-control" />
            <label for="txtProfileDesc">Description</label>
            <asp:TextBox ID="txtProfileDesc" runat="server" CssClass="form-control" />
            <asp:Button ID="btnUpdate" runat="server" CssClass="btn btn-primary" Text="OK" OnClick="Update_Click" />
            <input type="button" class="btn" value="Cancel" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
