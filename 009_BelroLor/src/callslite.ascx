<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="callslite.ascx.vb" Inherits="BelroLor.callslite" %>
<%@ Register TagPrefix="uc" TagName="queuefilter" Src="queuefilter.ascx" %>
<%-- The lite list of calls (mainlite8.aspx?pagemode=2[&queueid=N][&callstatusid=S]): the user's own calls, or a
     queue's chosen in the queue filter; a status link narrows them; a call opens in manage_call_lite.aspx. --%>
<h3><asp:Label ID="lblCallTitle" runat="server" /></h3>
<uc:queuefilter ID="QueueFilter1" runat="server" />
<div class="statuslinks"><asp:PlaceHolder ID="plcStatus" runat="server" /></div>
<asp:Repeater ID="rptCalls" runat="server">
    <HeaderTemplate><table class="grid" id="tblCallsLite"><tr><th>#</th><th>Subject</th><th>Status</th><th>Priority</th><th>Requester</th><th>Due</th></tr></HeaderTemplate>
    <ItemTemplate>
        <tr onclick="window.location='manage_call_lite.aspx?callid=<%# Eval("CallID") %>';" style="cursor:pointer">
            <td><a href="manage_call_lite.aspx?callid=<%# Eval("CallID") %>" onclick="event.stopPropagation();"><%# Eval("CallID") %></a></td>
            <td><%# Server.HtmlEncode(HTMLToPlainText(Convert.ToString(Eval("Subject")))) %></td>
            <td><%# Eval("CallStatusTitle") %></td>
            <td><%# Eval("PriorityLabel") %></td>
            <td><%# Server.HtmlEncode(Convert.ToString(Eval("RFN")) & " " & Convert.ToString(Eval("RLN"))) %></td>
            <td><%# Eval("DueDate") %></td>
        </tr>
    </ItemTemplate>
    <FooterTemplate></table></FooterTemplate>
</asp:Repeater>
