<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="secprofile_list.aspx.vb" Inherits="BelroLor.secprofile_list" %>
<%-- The security profiles, listed in secprofilemain.aspx; a row chosen calls the frame page's cmdItemSelected. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor</title>
    <script type="text/javascript">
        function cmdHighlight(row, intID) {
            if (parent && parent.cmdItemSelected) parent.cmdItemSelected(intID, "");
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <table class="table"><%= strClientBlock1 %></table>
    </form>
</body>
</html>
