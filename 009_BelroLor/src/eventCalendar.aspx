<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="eventCalendar.aspx.vb" Inherits="BelroLor.EventCalendar" %>
<%@ Register TagPrefix="bl" Namespace="BelroLor" Assembly="BelroLor" %>
<%-- The events (tbl_Events) on a month calendar (Controls/CalendarModule). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Event calendar</title>
</head>
<body>
    <form id="Form1" runat="server">
        <bl:CalendarModule ID="IxvadorCalendar" runat="server" />
    </form>
</body>
</html>
