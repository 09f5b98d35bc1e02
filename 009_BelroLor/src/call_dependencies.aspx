<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="call_dependencies.aspx.vb" Inherits="BelroLor.call_dependencies" EnableEventValidation="false" %>
<%-- A call's parent and child calls on a time line (?callid=N[&displayres=1..4 minutes/hours/days/weeks]).
     The break-link icon of a child posts hdnBreakLinkCallID (its parent link is cleared). --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Dependencies</title>
    <script type="text/javascript">
        var gUserID = "<asp:Literal ID="ltUserID" runat="server" />";
        function cmdBreakLink(strCallID) {
            if (!confirm("Break the link to " + strCallID + "?")) return;
            document.Form1.hdnBreakLinkCallID.value = strCallID;
            document.Form1.submit();
        }
        function cmdSetResolution() {
            var f = document.Form1;
            window.location = "call_dependencies.aspx?callid=" + f.hdnCallID.value + "&displayres=" + f.lstDisplayRes.value;
        }
        function cmdRecordClick(row, strCallID) { }
        function cmdRecordDblClick(row, strCallID) { window.open("manage_call_rich.aspx?callid=" + strCallID, "_blank"); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnCallID" runat="server" />
        <input type="hidden" id="hdnBreakLinkCallID" runat="server" />
        <asp:PlaceHolder ID="plcChart" runat="server" />
    </form>
</body>
</html>
