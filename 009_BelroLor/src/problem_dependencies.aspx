<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="problem_dependencies.aspx.vb" Inherits="BelroLor.problem_dependencies" EnableEventValidation="false" %>
<%-- A problem's parent and child problems on a time line (?problemid=N[&displayres=1..4 minutes/hours/days/weeks]).
     The break-link icon of a child posts hdnBreakLinkProblemID (its parent link is cleared). --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Dependencies</title>
    <script type="text/javascript">
        var gUserID = "<asp:Literal ID="ltUserID" runat="server" />";
        function cmdBreakLink(strProblemID) {
            if (!confirm("Break the link to " + strProblemID + "?")) return;
            document.Form1.hdnBreakLinkProblemID.value = strProblemID;
            document.Form1.submit();
        }
        function cmdSetResolution() {
            var f = document.Form1;
            window.location = "problem_dependencies.aspx?problemid=" + f.hdnProblemID.value + "&displayres=" + f.lstDisplayRes.value;
        }
        function cmdRecordClick(row, strProblemID) { }
        function cmdRecordDblClick(row, strProblemID) { window.open("manage_problem_rich.aspx?problemid=" + strProblemID, "_blank"); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnProblemID" runat="server" />
        <input type="hidden" id="hdnBreakLinkProblemID" runat="server" />
        <asp:PlaceHolder ID="plcChart" runat="server" />
    </form>
</body>
</html>
