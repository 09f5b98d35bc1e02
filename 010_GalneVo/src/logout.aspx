<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="logout.aspx.vb" Inherits="GalneVo.logout" %>
<!DOCTYPE html>
<html>
<head><title>Log out</title></head>
<body>
    <form id="form1" runat="server">
        <p>You are logged out. <a href="logon1.aspx">Log on again</a></p>
    </form>
</body>
</html>
