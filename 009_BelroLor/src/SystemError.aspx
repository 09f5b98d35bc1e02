<%@ Page Language="vb" AutoEventWireup="false" %>
<%-- Shows the error a page left in Session("HD_ERROR") (e.g. the licence key could not be read). --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - System error</title>
</head>
<body>
    <!-- #INCLUDE FILE="includes/inc_header_ng.aspx" -->
    <div class="panel">
        <p class="headingText">System error</p>
        <p class="errortext"><%= Server.HtmlEncode(CStr(Session("HD_ERROR"))) %></p>
        <p class="systemtext">Please contact your system administrator. <a href="default.aspx" target="_top">Back to the start page</a></p>
    </div>
    <!-- #INCLUDE FILE="includes/inc_footmain_ng.aspx" -->
</body>
</html>
