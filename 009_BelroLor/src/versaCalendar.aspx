<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Module3.vb" Inherits="BelroLor.CalendarPage" %>
<%@ Register TagPrefix="bl" Namespace="BelroLor" Assembly="BelroLor" %>
<%-- My Calendar (framed by versaCalendar_Nav): the signed-in user's calls and tasks on their due dates
     (Controls/CalendarModule), each opening its summary. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - My Calendar</title>
</head>
<body>
    <form id="Form1" runat="server">
        <bl:CalendarModule ID="VersaCalendar" runat="server" UserRecords="true" />
    </form>
</body>
</html>
