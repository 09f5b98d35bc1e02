<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="secprofilemain.aspx.vb" Inherits="BelroLor.secprofilemain" %>
<%-- Help-desk security profiles: the list (secprofile_list.aspx); Add / rename on secprofile.aspx, Edit opens
     the rights of the chosen profile (secprofile_settings.aspx). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor</title>
    <script type="text/javascript">
        var gID = 0;
        function cmdItemSelected(intID, strName) { gID = intID; }
        function cmdAdd() { window.open("secprofile.aspx", "_blank"); }
        function cmdEdit() { if (gID != 0) window.open("secprofile_settings.aspx?spid=" + gID, "_blank"); }
        function cmdRefresh() { frames["frmList"].location.reload(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <div class="panel">
            <p class="headingText">Security profiles</p>
            <iframe name="frmList" class="mainframe" src="secprofile_list.aspx"></iframe>
            <input type="button" class="btn" value="Add" onclick="cmdAdd();" />
            <input type="button" class="btn" value="Edit" onclick="cmdEdit();" />
            <input type="button" class="btn" value="Refresh" onclick="cmdRefresh();" />

        </div>
    </form>
</body>
</html>
