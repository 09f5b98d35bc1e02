<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="FormMain.aspx.vb" Inherits="BelroLor.FormMain" %>
<%-- Forms (the Form Builder, module 9): the list (Form_List.aspx); Add / Edit open formedit.aspx, Remove deletes the chosen form, Clone
     posts hdnCheckID (with hdnCloneAnswers). ?dmode=1: pop-up picker, Apply hands the chosen form to the opener
     (record_forms.aspx). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Forms</title>
    <script type="text/javascript">
        var gID = 0, gTitle = "";
        function cmdItemSelected(intID, strTitle) { gID = intID; gTitle = strTitle; }
        function cmdAdd() { window.open("formedit.aspx", "_blank"); }
        function cmdEdit() { if (gID != 0) window.open("formedit.aspx?FormID=" + gID, "_blank"); }
        function cmdRemove() {
            if (gID != 0 && confirm("Remove this form?")) frames["frmList"].location = "Form_List.aspx?alpha=27&del=1&formid=" + gID;
            gID = 0;
        }
        function cmdRefresh() { frames["frmList"].location.reload(); }
        function cmdClone() {
            if (gID == 0 || !confirm("Clone this form?")) return;
            document.Form1.hdnCheckID.value = gID; document.Form1.submit();
        }
        function cmdApply() {
            if (gID != 0 && window.opener && window.opener.cmdFormSelected) window.opener.cmdFormSelected(gID, gTitle);
            window.close();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnCheckID" runat="server" />
        <input type="hidden" id="hdnCloneAnswers" runat="server" value="0" />
        <table style="width: 100%">
            <tr>
                <td id="cellIFRAME" runat="server"><iframe name="frmList" class="mainframe" src="Form_List.aspx?alpha=27"></iframe></td>
                <td id="cellButtons" runat="server">
                    <input type="button" id="btnAdd" runat="server" class="btn" value="Add" onclick="cmdAdd();" /><br />
                    <input type="button" id="btnEdit" runat="server" class="btn" value="Edit" onclick="cmdEdit();" /><br />
                    <input type="button" id="btnRemove" runat="server" class="btn" value="Remove" onclick="cmdRemove();" /><br />
                    <input type="button" id="btnClone" runat="server" class="btn" value="Clone" onclick="cmdClone();" /><br />
                    <input type="button" id="btnRefresh" runat="server" class="btn" value="Refresh" onclick="cmdRefresh();" />
                </td>
            </tr>
        </table>
        <input type="button" id="btnApply" runat="server" class="btn" value="Apply" onclick="cmdApply();" />
    </form>
</body>
</html>
