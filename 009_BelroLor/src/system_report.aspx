<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="system_report.aspx.vb" Inherits="BelroLor.system_report" %>
<%-- System health report for administrators: server, database usage (tables over 10 MB; hdnDataSource holds the
     chart's data points) and application usage, as the code behind writes them. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <title>System Report</title>
    <link href="css/belrolor.css" rel="stylesheet" type="text/css" />
</head>
<body>
    <form id="form1" method="post" runat="server">
        <input type="hidden" id="hdnDataSource" runat="server" />
        <%# strHealthSummary %>
    </form>
</body>
</html>
