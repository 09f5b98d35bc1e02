<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="usermain.aspx.vb" Inherits="BelroLor.usermain" %>
<%-- Users [?dmode=1: chooser, Apply hands the user to the opener]: the list by first letter of the last
     name (user_list.aspx); Add / Edit open manage_user_details.aspx, Remove deletes the chosen user, CRM
     security applies a CRM security profile to the user (apply_security_profile.aspx). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Users</title>
    <script type="text/javascript">
        var gID = 0, gName = "", gAlpha = 27;
        function cmdItemSelected(intID, strName) { gID = intID; gName = strName; }
        function cmdList() {
            gID = 0;
            frames["frmList"].location = "user_list.aspx?alpha=" + gAlpha + (document.getElementById("chkArchived").checked ? "&archived=1" : "");
        }
        function cmdAlpha(n) { gAlpha = n; cmdList(); }
        function cmdAdd() { window.open("manage_user_details.aspx", "_blank"); }
        function cmdEdit() { if (gID != 0) window.open("manage_user_details.aspx?userid=" + gID, "_blank"); }
        function cmdRemove() {
            if (gID != 0 && confirm("Remove " + gName + "?")) frames["frmList"].location = "user_list.aspx?alpha=" + gAlpha + "&del=1&userid=" + gID;
            gID = 0;
        }
        function cmdCRMSecurity() { if (gID != 0) window.open("apply_security_profile.aspx?UserID=" + gID, "_blank"); }
        function cmdApply() {
            if (gID != 0 && window.opener && window.opener.cmdApplyUser) window.opener.cmdApplyUser(gID, gName);
            window.close();
        }
        function init() {
            var s = "";
            for (var i = 1; i <= 26; i++) s += "<a href=\"javascript:cmdAlpha(" + i + ");\">" + String.fromCharCode(64 + i) + "</a> ";
            document.getElementById("divAlpha").innerHTML = s + "<a href=\"javascript:cmdAlpha(27);\">All</a>";
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <div class="panel">
            <p class="headingText">Users</p>
            <div id="divAlpha"></div>
            <input type="checkbox" id="chkArchived" onclick="cmdList();" /><label for="chkArchived">Show archived users</label>
            <table class="table">
                <tr>
                    <td id="cellIFRAME" runat="server"><iframe name="frmList" class="mainframe" src="user_list.aspx?alpha=27"></iframe></td>
                    <td id="cellButtons" runat="server" style="vertical-align:top">
                        <input type="button" id="btnAdd" runat="server" class="btn" value="Add" onclick="cmdAdd();" /><br />
                        <input type="button" id="btnEdit" runat="server" class="btn" value="Edit" onclick="cmdEdit();" /><br />
                        <input type="button" id="btnRemove" runat="server" class="btn" value="Remove" onclick="cmdRemove();" /><br />
                        <input type="button" id="btnVCRMSecurity" runat="server" class="btn" value="CRM security" onclick="cmdCRMSecurity();" /><br />
                        <input type="button" id="btnRefresh" runat="server" class="btn" value="Refresh" onclick="cmdList();" />
                    </td>
                </tr>
            </table>
            <input type="button" id="btnApply" runat="server" class="btn btn-primary" value="Apply" onclick="cmdApply();" />
        </div>
    </form>
</body>
</html>
