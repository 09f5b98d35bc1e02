<%@ Page Language="vb" AutoEventWireup="false" %>
<%-- Where the pages send a user whose security check fails. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Access denied</title>
</head>
<body>
    <div class="panel">
        <p class="headingText">Access denied</p>
        <p class="errortext">You do not have access to this page, or your session has ended.</p>
        <p class="systemtext"><a href="default.aspx" target="_top">Sign in again</a></p>
    </div>
</body>
</html>
