<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_sla_sets.aspx.vb" Inherits="BelroLor.manage_sla_sets" %>
<%-- The SLA of a combination of company, site, cost centre, division and department: Lookup (txtMode=1)
     shows the SLA the combination has; Set (txtMode=2, administrators) gives it the chosen SLA (a new
     mapping row when it has none). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - SLA sets</title>
    <script type="text/javascript">
        function cmdMode(intMode) {
            document.Form1.txtMode.value = intMode;
            document.Form1.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtMode" runat="server" value="0" />
        <div class="panel">
            <p class="headingText">SLA sets</p>
            <table class="table">
                <tr><td>Company</td><td><asp:DropDownList ID="lstKey1" runat="server" CssClass="form-control" /></td>
                    <td>Division</td><td><asp:DropDownList ID="lstKey4" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Site</td><td><asp:DropDownList ID="lstKey2" runat="server" CssClass="form-control" /></td>
                    <td>Department</td><td><asp:DropDownList ID="lstKey5" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Cost centre</td><td><asp:DropDownList ID="lstKey3" runat="server" CssClass="form-control" /></td>
                    <td>SLA</td><td><asp:DropDownList ID="lstSLA" runat="server" CssClass="form-control" /></td></tr>
            </table>
            <input type="button" id="btnLookup" runat="server" class="btn" value="Lookup" onclick="cmdMode(1);" />
            <input type="button" id="btnSet" runat="server" class="btn btn-primary" value="Set" onclick="cmdMode(2);" />
        </div>
    </form>
</body>
</html>
