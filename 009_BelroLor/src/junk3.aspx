<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="junk3.aspx.vb" Inherits="BelroLor.junk3" %>
<%-- Says whether a change request exists (?id=N): "Valid Record" or "Record Invalid". --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server"><title>belroLor</title></head>
<body>
    <form id="form1" runat="server"></form>
</body>
</html>
