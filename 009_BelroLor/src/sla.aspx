<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="sla.aspx.vb" Inherits="BelroLor.sla" %>
<%-- Adds an SLA (a mapping row whose company, site, cost centre, division and department are
     "<Unassigned>" until set on slasearch.aspx). OK posts it; the window then closes. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - New SLA</title>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtMode" runat="server" />
        <div class="panel">
            <label for="txtSLA">SLA</label>
            <asp:TextBox ID="txtSLA" runat="server" CssClass="form-control" />
            <input type="button" class="btn btn-primary" value="OK" onclick="document.Form1.submit();" />
            <input type="button" class="btn" value="Cancel" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
