<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="printevent.aspx.vb" Inherits="BelroLor.printevent" %>
<%-- The printable view of an event (?eventid), for users of a queue it is published to. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Event</title>
</head>
<body>
    <form id="Form1" runat="server">
        <div class="noprint"><input type="button" value="Print" onclick="window.print();" /></div>
        <asp:Image ID="imgCorporateLogo1" runat="server" Visible="false" />
        <p class="headingText"><%# Server.HtmlEncode("" & oEventDetails.EventTitle) %></p>
        <table class="printTable" width="100%">
            <tr><td class="fieldLabel">Start</td><td><%# If(oEventDetails.EventID = 0, "", oDateFormat.DisplayFormat(oEventDetails.EventStartDate, True)) %></td></tr>
            <tr><td class="fieldLabel">End</td><td><%# If(oEventDetails.EventID = 0, "", oDateFormat.DisplayFormat(oEventDetails.EventEndDate, True)) %></td></tr>
            <tr><td class="fieldLabel">Event</td><td><%# Server.HtmlEncode("" & oEventDetails.EventItem) %></td></tr>
        </table>
    </form>
</body>
</html>
