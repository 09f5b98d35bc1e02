<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ixvadorReportBuilder.aspx.vb" Inherits="BelroLor.ixvadorReportBuilder" %>
<%-- Ad-hoc report builder (?reportid, ?print=1&startdate&enddate): a base table (hdnBaseTable), fields (hdnReportFields
     "table|field|alias|link|target|compare;..."), filters (hdnAppliedFilters "idx,field,operator 1-4,value:...") and a
     date range. Run posts the form; Save (hdnSave=1) stores it in tbl_ixvadorReports under hdnReportName; hdnExport=1
     sends the results as Excel, hdnPrint=1 as a printable page; hdnDelete=id deletes a saved report. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <meta charset="utf-8" />
    <link href="../../css/belrolor.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript" src="../../scripts/belrolor.js"></script>
    <title>belroLor - Report builder</title>

    <script type="text/javascript">

        var gReportID = "", gRow = null;

        function CmdRecordClick(objRow) {
            if (gRow) gRow.style.backgroundColor = "";
            gRow = objRow;
            objRow.style.backgroundColor = "#cce8ff";
        }

        function CmdRowSelected(intReportID) { gReportID = intReportID; }

        function CmdEditRecord() {
            if (gReportID != "") location.href = "ixvadorReportBuilder.aspx?reportid=" + gReportID;
        }

        function CmdDeleteReport(intReportID, strReportName) {
            if (!confirm("Delete the report '" + strReportName + "'?")) return;
            document.forms[0].hdnDelete.value = intReportID;
            document.forms[0].submit();
        }

        // The hidden start and end dates from the day, month and year lists.
        function cmdSetDates() {
            var f = document.forms[0];
            f.startDate.value = f.field4.value + "-" + f.field3.value + "-" + f.field2.value;
            f.endDate.value = f.field7.value + "-" + f.field6.value + "-" + f.field5.value;
        }

        // The report's type (a template of versaReportBuilderService: its base table, date field and fields), its
        // category (narrows the types) and chart, chosen from the lists; the fields ticked make hdnReportFields.
        var gTemplates = [];

        function loadTemplates(intID) {
            var x = new XMLHttpRequest();
            x.open("GET", "../../versaReportBuilderService.asmx/GetReportTemplate?TemplateId=" + intID);
            x.onload = function () {
                var t = x.status == 200 && x.responseXML ? x.responseXML.getElementsByTagName("ReportTemplate")[0] : null;
                if (t) { gTemplates.push({ id: intID, xml: t }); loadTemplates(intID + 1); } else fillLists();
            };
            x.onerror = fillLists;
            x.send();
        }

        function addOption(o, strValue, strText) { o.options[o.options.length] = new Option(strText, strValue); }

        function fillLists() {
            var f = document.forms[0], c = f.lstReportCategory, seen = {};
            c.options.length = 0;
            addOption(c, "", "All");
            for (var i = 0; i < gTemplates.length; i++) {
                var strCat = gTemplates[i].xml.getAttribute("category");
                if (!seen[strCat]) { seen[strCat] = 1; addOption(c, strCat, strCat); }
            }
            c.value = f.hdnReportCategory.value;
            f.lstChartType.options.length = 0;
            var aryCharts = [["", "None"], ["COLUMN", "Column"], ["BAR", "Bar"], ["LINE", "Line"], ["PIE", "Pie"]];
            for (var i = 0; i < aryCharts.length; i++) addOption(f.lstChartType, aryCharts[i][0], aryCharts[i][1]);
            f.lstChartType.value = f.hdnReportChart.value;
            cmdCategoryChange(true);
        }

        function cmdCategoryChange(blnKeep) {
            var f = document.forms[0], o = f.lstReportType;
            f.hdnReportCategory.value = f.lstReportCategory.value;
            o.options.length = 0;
            addOption(o, "0", "{ Select Below }");
            for (var i = 0; i < gTemplates.length; i++) {
                if (f.hdnReportCategory.value == "" || gTemplates[i].xml.getAttribute("category") == f.hdnReportCategory.value) addOption(o, gTemplates[i].id, gTemplates[i].xml.getAttribute("name"));
            }
            o.value = f.hdnReportTemplateID.value;
            if (o.selectedIndex < 0) o.selectedIndex = 0;
            cmdTypeChange(blnKeep === true);
        }

        function cmdTypeChange(blnKeep) {
            var f = document.forms[0], d = document.getElementById("divFields"), t = null;
            for (var i = 0; i < gTemplates.length; i++) if (gTemplates[i].id == f.lstReportType.value) t = gTemplates[i].xml;
            var strKept = ";" + f.hdnReportFields.value + ";";
            d.innerHTML = "";
            f.hdnReportTemplateID.value = t ? f.lstReportType.value : "0";
            if (!t) return;
            if (!blnKeep) strKept = "";
            f.hdnBaseTable.value = t.getAttribute("basetable");
            f.hdnDateField.value = t.getAttribute("datefield") || "0";
            if (f.hdnReportCategory.value == "") f.hdnReportCategory.value = t.getAttribute("category");
            var aryFields = t.getElementsByTagName("Field");
            for (var i = 0; i < aryFields.length; i++) {
                var a = aryFields[i], strField = [f.hdnBaseTable.value, a.getAttribute("name"), a.getAttribute("alias"),
                    a.getAttribute("link") || "null", a.getAttribute("target") || "", "0"].join("|");
                var l = document.createElement("label"), b = document.createElement("input");
                b.type = "checkbox"; b.value = strField; b.onclick = cmdFieldsChange;
                b.checked = strKept == "" || strKept.indexOf(";" + strField + ";") >= 0;
                l.appendChild(b); l.appendChild(document.createTextNode(" " + a.getAttribute("alias") + " "));
                d.appendChild(l);
            }
            cmdFieldsChange();
        }

        function cmdFieldsChange() {
            var aryBoxes = document.getElementById("divFields").getElementsByTagName("input"), aryFields = [];
            for (var i = 0; i < aryBoxes.length; i++) if (aryBoxes[i].checked) aryFields.push(aryBoxes[i].value);
            document.forms[0].hdnReportFields.value = aryFields.join(";");
        }

        window.onload = function () { loadTemplates(1); };

        function cmdRun(intExport, intPrint) {
            var f = document.forms[0];
            cmdSetDates();
            f.hdnSave.value = "0";
            f.hdnExport.value = intExport;
            f.hdnPrint.value = intPrint;
            f.target = (intExport == 1 || intPrint == 1) ? "_blank" : "";
            f.submit();
        }

        function cmdSave() {
            var f = document.forms[0];
            var strName = prompt("Report name", f.hdnReportName.value);
            if (!strName) return;
            cmdSetDates();
            f.hdnReportName.value = strName;
            f.hdnSave.value = "1";
            f.target = "";
            f.submit();
        }

    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnMode" runat="server" />
        <input type="hidden" id="hdnReportID" runat="server" value="0" />
        <input type="hidden" id="hdnReportName" runat="server" />
        <input type="hidden" id="hdnSave" runat="server" value="0" />
        <input type="hidden" id="hdnDelete" runat="server" />
        <input type="hidden" id="hdnBrowse" runat="server" />
        <input type="hidden" id="hdnTabID" runat="server" value="1" />
        <input type="hidden" id="hdnExport" runat="server" />
        <input type="hidden" id="hdnPrint" runat="server" />
        <input type="hidden" id="hdnReportTemplateID" runat="server" value="0" />
        <input type="hidden" id="hdnBaseTable" runat="server" />
        <input type="hidden" id="hdnReportCategory" runat="server" />
        <input type="hidden" id="hdnReportChart" runat="server" />
        <input type="hidden" id="hdnReportFields" runat="server" />
        <input type="hidden" id="hdnAppliedFilters" runat="server" />
        <input type="hidden" id="hdnDateField" runat="server" value="0" />
        <input type="hidden" id="hdnSortBy" runat="server" />
        <input type="hidden" id="hdnMaxPages" runat="server" />
        <input type="hidden" id="hdnDir" runat="server" />
        <asp:PlaceHolder ID="plc1" runat="server" />

        <asp:PlaceHolder ID="plcSection1" runat="server">
            <h3>Saved reports (<asp:Label ID="lblNumRecords" runat="server" />)</h3>
            <asp:GridView ID="gvReportListing" runat="server" AutoGenerateColumns="False" OnRowDataBound="gvReportListing_RowDataBound" CssClass="grid" Width="100%">
                <Columns>
                    <asp:BoundField DataField="ReportID" HeaderText="ID" />
                    <asp:TemplateField>
                        <ItemTemplate>
                            <asp:Image ID="imgLocked" runat="server" Visible="False" />
                            <asp:Image ID="imgTrash" runat="server" Visible="False" />
                        </ItemTemplate>
                    </asp:TemplateField>
                    <asp:BoundField DataField="ReportName" HeaderText="Report" />
                    <asp:BoundField DataField="CreatedByName" HeaderText="Created by" />
                    <asp:BoundField DataField="LastUpdated" HeaderText="Last updated" />
                </Columns>
            </asp:GridView>
            <asp:Label ID="lblSysMsg" runat="server" Text="No saved reports yet." />

            <h3>Report</h3>
            <table class="form">
                <tr><td>Type</td><td><select id="lstReportType" runat="server" onchange="cmdTypeChange(false);"></select></td>
                    <td>Category</td><td><select id="lstReportCategory" runat="server" onchange="cmdCategoryChange(false);"></select></td>
                    <td>Chart</td><td><select id="lstChartType" runat="server" onchange="document.forms[0].hdnReportChart.value = this.value;"></select></td></tr>
                <tr><td>Fields</td><td colspan="5"><div id="divFields"></div></td></tr>
                <tr><td>Show</td><td><select id="lstShow" runat="server">
                        <option value="0">All</option><option value="10">Top 10</option><option value="50">Top 50</option><option value="100">Top 100</option>
                    </select></td>
                    <td>Table</td><td><input type="checkbox" id="cboxShowTable" runat="server" checked="checked" /></td></tr>
                <tr><td>From</td><td colspan="5"><input type="hidden" id="startDate" runat="server" />
                    <select id="field2" runat="server"></select> <select id="field3" runat="server"></select> <select id="field4" runat="server"></select></td></tr>
                <tr><td>To</td><td colspan="5"><input type="hidden" id="endDate" runat="server" />
                    <select id="field5" runat="server"></select> <select id="field6" runat="server"></select> <select id="field7" runat="server"></select></td></tr>
            </table>
            <input type="button" value="Run" onclick="cmdRun(0, 0);" />
            <input type="button" value="Save" onclick="cmdSave();" />
            <input type="button" value="Excel" onclick="cmdRun(1, 0);" />
            <input type="button" value="Print" onclick="cmdRun(0, 1);" />

            <asp:Label ID="lblReportError" runat="server" Visible="False" />
            <asp:GridView ID="gvReportResults" runat="server" AutoGenerateColumns="True" AllowSorting="True" CssClass="grid" Width="100%" />
        </asp:PlaceHolder>
        <asp:PlaceHolder ID="plcSection2" runat="server" />
    </form>
</body>
</html>
