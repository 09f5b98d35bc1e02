<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crm_report_list.aspx.vb" Inherits="BelroLor.crm_report_list" %>
<%-- The CRM reports the user may run (?alpha 1-26 = first letter, 27 = all; ?dmode=1 active only, ?rmode=1 the
     system's own; ?del=1&reportid removes one, administrators only); a click selects, a double click runs. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - CRM report list</title>
    <script type="text/javascript">
        var gReportID = "", gReportName = "", gRow = null;
        function CmdRecordClick(objRow) {
            if (gRow) gRow.style.backgroundColor = "";
            gRow = objRow;
            objRow.style.backgroundColor = "#cce8ff";
        }
        function cmdSelect(strReportID, strReportName) { gReportID = strReportID; gReportName = strReportName; }
        function cmdOpenReport() { if (gReportID != "") window.open("crm_reporting_dashboard.aspx?reportid=" + gReportID, "report" + gReportID); }
        function cmdAlpha(intAlpha) {
            var q = location.search.replace(/[?&](alpha|del|reportid)=-?\d+/g, "").replace(/^&/, "?");
            location.href = "crm_report_list.aspx" + (q == "" ? "?" : q + "&") + "alpha=" + intAlpha;
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <div class="alphaBar">
            <script type="text/javascript">
                for (var i = 1; i <= 26; i++) document.write('<a href="javascript:cmdAlpha(' + i + ');">' + String.fromCharCode(64 + i) + '</a> ');
            </script>
            <a href="javascript:cmdAlpha(27);">All</a>
        </div>
        <asp:GridView ID="gvReports" runat="server" AutoGenerateColumns="False" CssClass="grid" Width="100%" GridLines="None">
            <Columns>
                <asp:BoundField DataField="ReportName" HeaderText="Report" />
                <asp:TemplateField HeaderText="Type"><ItemTemplate><asp:Label ID="lblType" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField HeaderText="Last Updated"><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
        <script type="text/javascript">
            (function () { var r = document.getElementById("gvReports"); if (r) r.ondblclick = cmdOpenReport; })();
        </script>
    </form>
</body>
</html>
