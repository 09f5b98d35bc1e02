<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="AlertMaintenance.aspx.vb" Inherits="BelroLor.AlertMaintenance" %>
<%-- The scheduled maintenance due on a CRM organisation (?ParentTypeID=1) or contact (2) (&ParentID): its name,
     the maintenance date and its notes. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Scheduled maintenance</title>
</head>
<body>
    <form id="Form1" runat="server">
        <div class="panel">
            <p class="headingText">Scheduled maintenance</p>
            <p><%# strTitle %></p>
            <p><%# strDescription %></p>
            <input type="button" class="btn" value="Close" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
