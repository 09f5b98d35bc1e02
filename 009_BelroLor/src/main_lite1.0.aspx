<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="main_lite1.0.aspx.vb" Inherits="BelroLor.mainlite10" %>
<%-- The first lite page: greets the signed-in user and leads to the lite home and calls (mainlite8.aspx). --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor</title>
</head>
<body>
    <h3>Welcome <%# Server.HtmlEncode(oUserDetails.UserFirstName & " " & oUserDetails.UserLastName) %></h3>
    <p><a href="mainlite8.aspx?pagemode=1">Home</a> | <a href="mainlite8.aspx?pagemode=2">My <%# oGlobalSettings.SysLabels("SysLabel21") %></a> | <a href="manage_call_lite.aspx">New <%# oGlobalSettings.SysLabels("SysLabel1") %></a></p>
</body>
</html>
