<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="report_list.aspx.vb" Inherits="BelroLor.report_list" %>
<%-- The reports the user may run (?alpha 1-26 = first letter, 27 = all; ?dmode, ?rmode); a click selects, a double click runs. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Report list</title>

    <script type="text/javascript">

        var gReportID = "", gReportName = "", gRow = null;

        function cmdSelect(objRow, strReportID, strReportName) {
            if (gRow) gRow.style.backgroundColor = "";
            gRow = objRow;
            objRow.style.backgroundColor = "#cce8ff";
            gReportID = strReportID;
            gReportName = strReportName;
        }

        function cmdOpenReport() {
            if (gReportID != "") window.open("reporting_dashboard.aspx?reportid=" + gReportID, "report" + gReportID);
        }

        function cmdAlpha(intAlpha) {
            var q = location.search.replace(/[?&]alpha=\d+/, "").replace(/^&/, "?");
            location.href = "report_list.aspx" + (q == "" ? "?" : q + "&") + "alpha=" + intAlpha;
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
        <asp:DataGrid ID="dgReports" runat="server" AutoGenerateColumns="False" OnItemDataBound="CheckReport" CssClass="grid" Width="100%">
            <Columns>
                <asp:TemplateColumn>
                    <ItemTemplate><asp:Image ID="imgChartIcon" runat="server" /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="ReportName" HeaderText="Report" />
                <asp:TemplateColumn HeaderText="Type">
                    <ItemTemplate><asp:Label ID="lblType" runat="server" /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Last Updated">
                    <ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate>
                </asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
