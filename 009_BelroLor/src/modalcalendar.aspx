<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="modalcalendar.aspx.vb" Inherits="BelroLor.modalcalendar" %>
<%-- The date picker (calendar.aspx) in a frame, for pages that show it as a dialog. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Calendar</title>
</head>
<body>
    <form id="Form1" runat="server">
        <iframe id="ifmCalendar" runat="server" frameborder="0" style="width: 100%; height: 320px"></iframe>
    </form>
</body>
</html>
