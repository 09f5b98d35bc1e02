<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="queuefilter.ascx.vb" Inherits="BelroLor.queuefilter" %>
<%-- The lite queue filter: "My Cases" and each active queue of the user, linking the page again with that queueid. --%>
<div class="queuefilter">
<asp:Repeater ID="repQueues" runat="server">
    <ItemTemplate><a class="heading4" href="<%# GetQueueNavigateUrl(Eval("QID")) %>"><%# Server.HtmlEncode(Convert.ToString(Eval("QueueName"))) %></a>&nbsp;&nbsp;</ItemTemplate>
</asp:Repeater>
</div>
