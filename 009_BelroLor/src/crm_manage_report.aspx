<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crm_manage_report.aspx.vb" Inherits="BelroLor.crm_manage_report" %>
<%-- One saved CRM report (?reportid): name, security, status, description and the report XML; OK posts the form, which saves for an administrator and closes the window. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Manage CRM report</title>

    <script type="text/javascript">

        function cmdOK() {
            if (document.Form1.txtReportName.value == "") { alert("Please enter a report name."); return; }
            document.Form1.submit();
        }

    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <h3><asp:Literal ID="LiteralTitle" runat="server" /></h3>
        <input type="hidden" id="txtReportID" runat="server" />
        <table class="form">
            <tr><td>Name</td><td><asp:TextBox ID="txtReportName" runat="server" Width="400" /></td></tr>
            <tr><td>Security</td><td><select id="lstType" runat="server"></select></td></tr>
            <tr><td>Active</td><td><input type="checkbox" id="cboxStatus" runat="server" /></td></tr>
            <tr><td>Entered</td><td><asp:TextBox ID="txtDateEntered" runat="server" /></td></tr>
            <tr><td>Last updated</td><td><asp:TextBox ID="txtLastUpdated" runat="server" /></td></tr>
            <tr><td>Description</td><td><asp:TextBox ID="txtDescription" runat="server" TextMode="MultiLine" Rows="3" Width="400" /></td></tr>
            <tr><td>Report</td><td><textarea id="txtReport" runat="server" rows="20" cols="80"></textarea></td></tr>
        </table>
        <input type="button" id="btnOK" runat="server" value="OK" onclick="cmdOK();" />
        <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" />
    </form>
</body>
</html>
