<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crmsecprofile_list.aspx.vb" Inherits="BelroLor.CRMSecProfile_List" %>
<%-- The CRM security profiles (administrators only), listed in crmsecprofilemain.aspx; a row click shows its rights. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Security profiles</title>
    <script type="text/javascript">
        function cmdShowPermissions(row, strSPID) {
            if (parent && parent.cmdProfileSelected) parent.cmdProfileSelected(strSPID);
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <table class="table" width="100%"><%# strClientBlock1 %></table>
    </form>
</body>
</html>
