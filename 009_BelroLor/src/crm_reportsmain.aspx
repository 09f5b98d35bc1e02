<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crm_reportsmain.aspx.vb" Inherits="BelroLor.crm_reportsmain" %>
<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls" Assembly="BelroLor" %>
<%-- CRM reports: the list (crm_report_list.aspx) in a frame; Run opens the selected report in the CRM report
     viewer, Add / Edit in crm_manage_report; ?dmode=1 (chooser): Apply hands the report to the opener. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - CRM reports</title>
    <script type="text/javascript">
        function listUrl() { return "crm_report_list.aspx?alpha=27&dmode=" + document.Form1.txtDMode.value + "&rmode=" + document.Form1.txtRMode.value; }
        // The list frame keeps the selected report in gReportID (cmdSelect).
        function SelectedReportID() {
            var w = document.getElementById("SysReportFrame").contentWindow;
            return (w && w.gReportID) ? w.gReportID : "";
        }
        function cmdRunReport() {
            var id = SelectedReportID();
            if (id != "") window.open("crm_reporting_dashboard.aspx?reportid=" + id, "report" + id);
        }
        function cmdAdd() { window.open("crm_manage_report.aspx", "crm_manage_report"); }
        function cmdEdit() {
            var id = SelectedReportID();
            if (id != "") window.open("crm_manage_report.aspx?reportid=" + id, "crm_manage_report");
        }
        function cmdRemove() {
            var id = SelectedReportID();
            if (id != "" && confirm("Remove the selected report?"))
                document.getElementById("SysReportFrame").src = listUrl() + "&del=1&reportid=" + id + "&token=" + encodeURIComponent("<%# HttpUtility.JavaScriptStringEncode(gSecurityToken) %>");
        }
        function cmdRefresh() { document.getElementById("SysReportFrame").contentWindow.location.reload(); }
        function cmdApply() {
            var id = SelectedReportID();
            try { window.opener.cmdSetReport(id); } catch (err) { }
            window.close();
        }
        window.onload = function () { document.getElementById("SysReportFrame").src = listUrl(); };
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtDMode" runat="server" value="0" />
        <input type="hidden" id="txtRMode" runat="server" value="0" />
        <table width="100%" style="height: 95%">
            <tr>
                <td id="cellIFRAME" runat="server" style="height: 100%">
                    <bl:HtmlIframe runat="server" id="SysReportFrame" frameborder="0" style="width: 100%; height: 500px" />
                </td>
                <td id="cellButtons" runat="server" valign="top" style="width: 110px">
                    <input type="button" value="Run" onclick="cmdRunReport();" /><br />
                    <input type="button" id="btnAdd" runat="server" value="Add" onclick="cmdAdd();" /><br />
                    <input type="button" id="btnEdit" runat="server" value="Edit" onclick="cmdEdit();" /><br />
                    <input type="button" id="btnRemove" runat="server" value="Remove" onclick="cmdRemove();" /><br />
                    <input type="button" id="btnRefresh" runat="server" value="Refresh" onclick="cmdRefresh();" />
                </td>
            </tr>
        </table>
        <input type="button" id="btnApply" runat="server" value="Apply" onclick="cmdApply();" />
    </form>
</body>
</html>
