<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="SystemRefresh.aspx.vb" Inherits="BelroLor.SystemRefresh" %>
<%-- Keeps the session alive: reloads itself every Refresh1 seconds (the application's setting; 0 = no reload). --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <% If intRefresh > 0 Then %><meta http-equiv="refresh" content="<%= intRefresh %>" /><% End If %>
    <title>Refresh</title>
</head>
<body>
    <form id="Form1" runat="server"></form>
</body>
</html>
