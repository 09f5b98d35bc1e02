<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="updatetemplatemain.aspx.vb" Inherits="BelroLor.updatetemplatemain" %>
<%-- Update (reply/e-mail) templates [?dmode=1: chooser, Apply hands the template to the opener]: the list by
     first letter (updatetemplate_list.aspx) and Add / Edit (updaterich.aspx?dmode=1&templateid=), Remove,
     Refresh. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Update templates</title>
    <script type="text/javascript">
        var gTemplateID = 0, gAlpha = 27;
        function cmdTemplateSelected(intTemplateID, strName) { gTemplateID = intTemplateID; }
        function cmdAlpha(n) { gAlpha = n; gTemplateID = 0; frames["frmList"].location = "updatetemplate_list.aspx?alpha=" + n; }
        function cmdAdd() { window.open("updaterich.aspx?dmode=1&templateid=0", "_blank"); }
        function cmdEdit() { if (gTemplateID != 0) window.open("updaterich.aspx?dmode=1&templateid=" + gTemplateID, "_blank"); }
        function cmdRemove() {
            if (gTemplateID != 0 && confirm("Remove this template?"))
                frames["frmList"].location = "updatetemplate_list.aspx?alpha=" + gAlpha + "&del=1&templateid=" + gTemplateID;
            gTemplateID = 0;
        }
        function cmdRefresh() { frames["frmList"].location.reload(); }
        function cmdApply() {
            if (gTemplateID != 0 && window.opener && window.opener.cmdApplyTemplate) window.opener.cmdApplyTemplate(gTemplateID);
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
            <p class="headingText">Update templates</p>
            <div id="divAlpha"></div>
            <table class="table">
                <tr>
                    <td id="cellIFRAME" runat="server"><iframe name="frmList" class="mainframe" src="updatetemplate_list.aspx?alpha=27"></iframe></td>
                    <td id="cellButtons" runat="server" style="vertical-align:top">
                        <input type="button" id="btnAdd" runat="server" class="btn" value="Add" onclick="cmdAdd();" /><br />
                        <input type="button" id="btnEdit" runat="server" class="btn" value="Edit" onclick="cmdEdit();" /><br />
                        <input type="button" id="btnRemove" runat="server" class="btn" value="Remove" onclick="cmdRemove();" /><br />
                        <input type="button" id="btnRefresh" runat="server" class="btn" value="Refresh" onclick="cmdRefresh();" />
                    </td>
                </tr>
            </table>
            <input type="button" id="btnApply" runat="server" class="btn btn-primary" value="Apply" onclick="cmdApply();" />
        </div>
    </form>
</body>
</html>
