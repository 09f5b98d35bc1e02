<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ChangeRequestPolicies.aspx.vb" Inherits="BelroLor.ChangeRequestPolicies" %>
<%-- Change request approval policies (module 13, administrators): the list (ChangeRequestPolicies_list.aspx);
     Add / Edit open changerequestpolicy.aspx, Remove deletes the chosen policy. ?dmode=1: the list alone
     with an Apply button that hands the chosen policy to the opener's cmdApplyPolicy. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Approval policies</title>
    <script type="text/javascript">
        var gID = 0, gAlpha = 1;
        function cmdItemSelected(intID, strName) { gID = intID; }
        function cmdList(strQuery) { gID = 0; frames["frmList"].location = "ChangeRequestPolicies_list.aspx?alpha=" + gAlpha + (strQuery || ""); }
        function cmdAlpha(intAlpha) { gAlpha = intAlpha; cmdList(); }
        function cmdAdd() { window.open("changerequestpolicy.aspx", "_blank"); }
        function cmdEdit() { if (gID != 0) window.open("changerequestpolicy.aspx?policyid=" + gID, "_blank"); }
        function cmdRemove() { if (gID != 0 && confirm("Remove this policy?")) cmdList("&del=1&policyid=" + gID); }
        function cmdRefresh() { cmdList(); }
        function cmdApply() {
            if (gID == 0) return;
            if (window.opener && !window.opener.closed && typeof window.opener.cmdApplyPolicy == "function") window.opener.cmdApplyPolicy(gID);
            window.close();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <div class="panel">
            <p class="headingText">Approval policies</p>
            <div><% For i As Integer = 1 To 26 %><a href="javascript:cmdAlpha(<%= i %>);"><%= Chr(i + 64) %></a> <% Next %><a href="javascript:cmdAlpha(27);">All</a></div>
            <table style="width: 100%">
                <tr>
                    <td id="cellIFRAME" runat="server"><iframe name="frmList" class="mainframe" src="ChangeRequestPolicies_list.aspx"></iframe></td>
                    <td id="cellButtons" runat="server" style="width: 120px; vertical-align: top">
                        <input type="button" id="btnAdd" runat="server" class="btn" value="Add" onclick="cmdAdd();" /><br />
                        <input type="button" id="btnEdit" runat="server" class="btn" value="Edit" onclick="cmdEdit();" /><br />
                        <input type="button" id="btnRemove" runat="server" class="btn" value="Remove" onclick="cmdRemove();" /><br />
                        <input type="button" id="btnRefresh" runat="server" class="btn" value="Refresh" onclick="cmdRefresh();" />
                    </td>
                </tr>
            </table>
            <input type="button" id="btnApply" runat="server" class="btn" value="Apply" onclick="cmdApply();" />
        </div>
    </form>
</body>
</html>
