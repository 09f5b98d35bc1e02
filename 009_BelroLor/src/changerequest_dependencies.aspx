<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="changerequest_dependencies.aspx.vb" Inherits="BelroLor.changerequest_dependencies" EnableEventValidation="false" %>
<%-- A change request's parent and child change requests on a time line (?changerequestid=N[&displayres=1..4 minutes/hours/days/weeks]).
     The break-link icon of a child posts hdnBreakLinkChangeRequestID (its parent link is cleared). --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Dependencies</title>
    <script type="text/javascript">
        var gUserID = "<asp:Literal ID="ltUserID" runat="server" />";
        function cmdBreakLink(strChangeRequestID) {
            if (!confirm("Break the link to " + strChangeRequestID + "?")) return;
            document.Form1.hdnBreakLinkChangeRequestID.value = strChangeRequestID;
            document.Form1.submit();
        }
        function cmdSetResolution() {
            var f = document.Form1;
            window.location = "changerequest_dependencies.aspx?changerequestid=" + f.hdnChangeRequestID.value + "&displayres=" + f.lstDisplayRes.value;
        }
        function cmdRecordClick(row, strChangeRequestID) { }
        function cmdRecordDblClick(row, strChangeRequestID) { window.open("manage_changerequest_rich.aspx?changerequestid=" + strChangeRequestID, "_blank"); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnChangeRequestID" runat="server" />
        <input type="hidden" id="hdnBreakLinkChangeRequestID" runat="server" />
        <asp:PlaceHolder ID="plcChart" runat="server" />
    </form>
</body>
</html>
