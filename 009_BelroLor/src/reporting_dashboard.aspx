<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="reporting_dashboard.aspx.vb" Inherits="BelroLor.reporting_dashboard" ValidateRequest="false" %>
<%-- The report viewer: ?reportid runs a stored report (tables and charts); ?design=1 shows the parameters and the
     report definition (txtReport) to run from here; export 1 screen, 2 Word, 3 Excel, 4 PDF. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Reporting Dashboard</title>

    <script type="text/javascript">

        // Runs the report with the chosen parameters; the dates come from the day, month and year lists.
        function cmdRunReport() {
            var f = document.Form1;
            f.startDate.value = f.field4.value + "-" + f.field3.value + "-" + f.field2.value;
            f.endDate.value = f.field7.value + "-" + f.field6.value + "-" + f.field5.value;
            f.txtPrint.value = "1";
            f.submit();
        }

        // The report as a file: its output posted to report_download.aspx.
        function cmdExport(strExtension) {
            var f = document.getElementById("frmExport");
            f.Extension.value = strExtension;
            f.FileName.value = document.Form1.hdnReportName.value;
            f.HtmlContent.value = document.getElementById("divReport").innerHTML;
            f.submit();
        }

    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnReportID" runat="server" value="0" />
        <input type="hidden" id="hdnReportName" runat="server" value="" />
        <input type="hidden" id="txtPrint" runat="server" value="0" />
        <input type="hidden" id="hdnMinMax" runat="server" value="min" />
        <input type="hidden" id="hdnClientChartData" runat="server" value="" />
        <input type="hidden" id="hdnQueueID" runat="server" value="0" />
        <input type="hidden" id="hdnGroupID" runat="server" value="0" />
        <input type="hidden" id="hdnUserID" runat="server" value="0" />
        <input type="hidden" id="hdnKey1" runat="server" value="0" />
        <input type="hidden" id="hdnKey2" runat="server" value="0" />
        <input type="hidden" id="hdnKey3" runat="server" value="0" />
        <input type="hidden" id="startDate" runat="server" value="" />
        <input type="hidden" id="endDate" runat="server" value="" />
        <asp:Panel ID="pnlSection1" runat="server">
            <div id="tabBody" runat="server">
                <label for="txtFreeText">Text</label>
                <input type="text" id="txtFreeText" runat="server" />
                <p>
                    From
                    <select id="field2" runat="server"></select>
                    <select id="field3" runat="server"></select>
                    <select id="field4" runat="server"></select>
                    To
                    <select id="field5" runat="server"></select>
                    <select id="field6" runat="server"></select>
                    <select id="field7" runat="server"></select>
                </p>
                <select id="lstParam1" runat="server"></select>
                <select id="lstParam2" runat="server"></select>
                <select id="lstParam3" runat="server"></select>
                <asp:DropDownList ID="lstParam4" runat="server" />
                <asp:DropDownList ID="lstParam5" runat="server" />
                <asp:DropDownList ID="lstParam6" runat="server" />
                <asp:DropDownList ID="lstParam7" runat="server" />
                <asp:DropDownList ID="lstParam8" runat="server" />
                <asp:DropDownList ID="lstParam9" runat="server" />
                <asp:DropDownList ID="lstParam10" runat="server" />
                <asp:DropDownList ID="lstParam11" runat="server" />
                <asp:DropDownList ID="lstParam12" runat="server" />
                <select id="lstParam13" runat="server"></select>
                <asp:DropDownList ID="lstParam14" runat="server" />
                <select id="lstParam15" runat="server"></select>
                <asp:DropDownList ID="lstParam16" runat="server" />
                <select id="lstParam17" runat="server"></select>
                <asp:DropDownList ID="lstParam18" runat="server" />
                <textarea id="txtReport" runat="server" rows="12" cols="100"></textarea>
                <p>
                    <input type="radio" id="rbExport1" name="rbExport" runat="server" checked="true" /> Screen
                    <input type="radio" id="rbExport2" name="rbExport" runat="server" /> Word
                    <input type="radio" id="rbExport3" name="rbExport" runat="server" /> Excel
                    <input type="radio" id="rbExport4" name="rbExport" runat="server" /> PDF
                </p>
                <input type="button" value="Run" onclick="cmdRunReport();" />
            </div>
        </asp:Panel>
        <div class="noprint">
            <input type="button" value="PDF" onclick="cmdExport('pdf');" />
            <input type="button" value="Word" onclick="cmdExport('doc');" />
            <input type="button" value="Excel" onclick="cmdExport('xls');" />
        </div>
        <div id="divReport">
            <asp:Label ID="lblSysMsg" runat="server" Visible="false" />
            <asp:PlaceHolder ID="plcReport1" runat="server" />
            <asp:PlaceHolder ID="plcReport2" runat="server" />
        </div>
        <asp:Literal ID="ltDebug" runat="server" />
    </form>
    <form id="frmExport" method="post" action="report_download.aspx" target="_blank">
        <input type="hidden" name="Extension" value="pdf" />
        <input type="hidden" name="FileName" value="" />
        <input type="hidden" name="HtmlContent" value="" />
    </form>
</body>
</html>
