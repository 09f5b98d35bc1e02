<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="globalsettings_main.aspx.vb" Inherits="BelroLor.globalsettings_main" %>
<%-- System and portal settings (administrators only): one tab for the application's settings and one per
     portal instance (their titles in gConnectTitles), each opening manage_global_settings.aspx below;
     "Add portal instance" posts hdnAddInstance=1 (the new instance copies instance 1). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Settings</title>
    <script type="text/javascript">
        var gTitles = <%= HttpUtility.JavaScriptStringEncode(gConnectTitles, True) %>;

        function cmdTab(n) {
            var f = document.form1;
            f.hdnTabID.value = n;
            f.hdnTypeID.value = n == 0 ? "1" : "2";
            frames["frmSettings"].location = "manage_global_settings.aspx?typeid=" + f.hdnTypeID.value + "&instanceid=" + n;
        }
        function cmdAddInstance() {
            document.form1.hdnAddInstance.value = "1";
            document.form1.submit();
        }
        function init() {
            var titles = gTitles == "" ? [] : gTitles.split(";");
            var s = "<a href=\"javascript:cmdTab(0);\">belroLor</a>";
            for (var i = 0; i < titles.length; i++) s += " | <a href=\"javascript:cmdTab(" + (i + 1) + ");\">" + titles[i].replace(/</g, "&lt;") + "</a>";
            document.getElementById("divTabs").innerHTML = s;
            cmdTab(0);
        }
    </script>
</head>
<body onload="init();">
    <form id="form1" runat="server">
        <input type="hidden" id="hdnTypeID" runat="server" value="1" />
        <input type="hidden" id="hdnTabID" runat="server" value="0" />
        <input type="hidden" id="hdnMaxTabs" runat="server" />
        <input type="hidden" id="hdnAddInstance" runat="server" value="0" />
        <div class="panel">
            <div id="divTabs"></div>
            <input type="button" class="btn" value="Add portal instance" onclick="cmdAddInstance();" />
            <iframe name="frmSettings" class="mainframe"></iframe>
        </div>
    </form>
</body>
</html>
