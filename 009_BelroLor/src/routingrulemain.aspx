<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="routingrulemain.aspx.vb" Inherits="BelroLor.routingrulemain" %>
<%-- Mail routing rules (applied by the mail-in service 011 in their order): the list by first letter of the
     name (routingrule_list.aspx; "All" lists them in order, where Up / Down move the chosen rule); Add / Edit
     open manage_rule.aspx, Remove deletes the chosen rule. [?dmode=1: the list alone] --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Mail Routing Rules</title>
    <script type="text/javascript">
        var gID = 0, gName = "", gAlpha = 27;
        function cmdItemSelected(intID, strName) { gID = intID; gName = strName; }
        function cmdList() { gID = 0; frames["frmList"].location = "routingrule_list.aspx?alpha=" + gAlpha; }
        function cmdAlpha(n) { gAlpha = n; cmdList(); }
        function cmdAdd() { window.open("manage_rule.aspx", "_blank"); }
        function cmdEdit() { if (gID != 0) window.open("manage_rule.aspx?ruleid=" + gID, "_blank"); }
        function cmdRemove() {
            if (gID != 0 && confirm("Remove " + gName + "?")) frames["frmList"].location = "routingrule_list.aspx?alpha=" + gAlpha + "&del=1&ruleid=" + gID;
            gID = 0;
        }
        function cmdMove(intDir) { if (gAlpha == 27 && frames["frmList"].cmdMove) frames["frmList"].cmdMove(intDir); }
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
            <p class="headingText">Mail Routing Rules</p>
            <div id="divAlpha"></div>
            <table class="table">
                <tr>
                    <td id="cellIFRAME" runat="server"><iframe name="frmList" class="mainframe" src="routingrule_list.aspx?alpha=27"></iframe></td>
                    <td id="cellButtons" runat="server" style="vertical-align:top">
                        <input type="button" id="btnAdd" runat="server" class="btn" value="Add" onclick="cmdAdd();" /><br />
                        <input type="button" id="btnEdit" runat="server" class="btn" value="Edit" onclick="cmdEdit();" /><br />
                        <input type="button" id="btnRemove" runat="server" class="btn" value="Remove" onclick="cmdRemove();" /><br />
                        <input type="button" id="btnRefresh" runat="server" class="btn" value="Refresh" onclick="cmdList();" /><br />
                        <input type="button" id="btnUp" runat="server" class="btn" value="Up" onclick="cmdMove(-1);" /><br />
                        <input type="button" id="btnDown" runat="server" class="btn" value="Down" onclick="cmdMove(1);" />
                    </td>
                </tr>
            </table>
        </div>
    </form>
</body>
</html>
