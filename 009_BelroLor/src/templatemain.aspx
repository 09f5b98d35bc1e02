<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="templatemain.aspx.vb" Inherits="BelroLor.templatemain" %>
<%-- Record templates (?recordtypeid=1|4|8 [&dmode=1: chooser, Apply hands the template to the opener]):
     the list (template-list.aspx, all or by first letter) and Add / Edit (the record form with ?templateid=), Remove, Refresh. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title></title>
    <script type="text/javascript">
        var gTemplateID = 0, gAlpha = 27;
        function cmdTemplateSelected(intTemplateID, strName) { gTemplateID = intTemplateID; }
        function cmdList() { return "template-list.aspx?recordtypeid=" + document.Form1.hdnRecordTypeID.value + "&alpha=" + gAlpha; }
        function cmdAlpha(n) { gAlpha = n; gTemplateID = 0; frames["frmList"].location = cmdList(); }
        function cmdForm() {
            var t = document.Form1.hdnRecordTypeID.value;
            return t == "4" ? "manage_problem_rich.aspx" : (t == "8" ? "manage_changerequest_rich.aspx" : "manage_call_rich.aspx");
        }
        function cmdAdd() { window.open(cmdForm() + "?templateid=0", "_blank"); }
        function cmdEdit() { if (gTemplateID != 0) window.open(cmdForm() + "?templateid=" + gTemplateID, "_blank"); }
        function cmdRemove() {
            if (gTemplateID != 0 && confirm("Remove this template?"))
                frames["frmList"].location = cmdList() + "&del=1&templateid=" + gTemplateID;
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
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <input type="hidden" id="hdnDisplayMode" runat="server" />
        <div class="panel">
            <table class="table">
                <tr><td id="tab1_1" runat="server" colspan="2"><asp:Label ID="lblTab1" runat="server" CssClass="headingText" /><div id="divAlpha"></div></td></tr>
                <tr>
                    <td id="cellIFRAME" runat="server"><iframe name="frmList" class="mainframe" src="template-list.aspx?recordtypeid=<%= hdnRecordTypeID.Value %>&amp;alpha=27"></iframe></td>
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
