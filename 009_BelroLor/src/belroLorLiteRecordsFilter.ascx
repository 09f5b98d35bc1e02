<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="belroLorLiteRecordsFilter.ascx.vb" Inherits="BelroLor.belroLorLiteRecordsFilter" %>
<%-- The lite frame's filters: a date range on the calendar, the user's queues ("My Cases" and each active queue) and
     the statuses; each link opens the frame again with queueid / statusid / startDate and endDate. --%>
<div class="litefilter">
    <asp:Calendar ID="calEntries" runat="server" SelectionMode="DayWeekMonth" />
    <h4>Queues</h4>
    <asp:Repeater ID="repQueues" runat="server" OnItemDataBound="CheckQueue">
        <ItemTemplate><div><asp:Image ID="imgQueueActive" runat="server" ImageUrl="images/blank.png" /> <a href="<%# GetQueueNavigateUrl(Eval("QID")) %>"><%# Server.HtmlEncode(Convert.ToString(Eval("QueueName"))) %></a></div></ItemTemplate>
    </asp:Repeater>
    <h4>Status</h4>
    <asp:Repeater ID="repStatus" runat="server" OnItemDataBound="CheckStatus">
        <ItemTemplate><div><asp:Image ID="imgStatusActive" runat="server" ImageUrl="images/blank.png" /> <a href="<%# GetStatusNavigateUrl(Eval("CallStatusID")) %>"><%# Server.HtmlEncode(Convert.ToString(Eval("CallStatusTitle"))) %></a></div></ItemTemplate>
    </asp:Repeater>
</div>
