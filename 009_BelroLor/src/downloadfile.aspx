<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="downloadfile.aspx.vb" Inherits="BelroLor.downloadfile" %>
<%-- Hands over a record's export (?recordid&recordtypeid: 1 call, 2 task, 4 problem, 8 change request), the zip the
     print page's exportzip=1 left in the TempFolder, and deletes it. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <title>belroLor - Download</title>
</head>
<body>
    <form id="form1" runat="server"></form>
</body>
</html>
