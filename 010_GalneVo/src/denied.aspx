<%@ Page Language="vb" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head><title>Access denied</title></head>
<body>
    <h3>Access denied</h3>
    <p>You do not have access to this page or record. <a href="logon1.aspx">Log on</a></p>
</body>
</html>
