<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="belroLorLiteRecords.ascx.vb" Inherits="BelroLor.belroLorLiteRecords" %>
<%-- The lite frame's calls (?queueid&statusid; else the user's default queue, not closed), ten a page: each with its
     subject, details, due date and attachment mark; view opens it in manage_call_lite.aspx, close in updatelite.aspx. --%>
<script type="text/javascript">
    function cmdViewEntry(strCallID) { window.location = "manage_call_lite.aspx?callid=" + strCallID; }
    function cmdDeleteEntry(strCallID) { window.location = "updatelite.aspx?callid=" + strCallID; }
</script>
<asp:Panel ID="pnlEntries" runat="server">
    <asp:Label ID="lblResults" runat="server" />
    <div id="divPageSummary" runat="server">Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" /> (<asp:Label ID="lblNumRecords" runat="server" /> records)</div>
    <asp:DataList ID="dlCalls" runat="server" OnItemDataBound="CheckCall" CssClass="grid">
        <ItemTemplate>
            <div class="heading4"><%# Eval("CallID") %> - <%# Server.HtmlEncode(Convert.ToString(Eval("Subject"))) %> (<%# Eval("CallStatusTitle") %>)</div>
            <asp:Panel ID="pnlEntryText" runat="server"><%# Server.HtmlEncode(Convert.ToString(Eval("RFN")) & " " & Convert.ToString(Eval("RLN"))) %></asp:Panel>
            <div>Due: <asp:Label ID="lblDueDate" runat="server" />
                <asp:Image ID="imgAttachments" runat="server" ImageUrl="images/attachment.png" AlternateText="Attachments" />
                <asp:ImageButton ID="imgView" runat="server" ImageUrl="images/review.png" AlternateText="View" Visible="<%# CanEdit %>" />
                <asp:ImageButton ID="imgDelete" runat="server" ImageUrl="images/blank.png" AlternateText="Close" Visible="<%# CanEdit %>" /></div>
        </ItemTemplate>
    </asp:DataList>
    <div id="divPager" runat="server">
        <input type="hidden" id="hdnMaxPages" runat="server" />
        <input type="button" id="btnPrev" runat="server" value="&lt;" onserverclick="btnPrev_ServerClick" />
        <input type="text" id="txtPageNum" runat="server" size="3" />
        <input type="button" id="btnNext" runat="server" value="&gt;" onserverclick="btnNext_ServerClick" />
    </div>
    <asp:Button ID="btnCreateNewCall" runat="server" Text="New call" OnClientClick="window.location = 'manage_call_lite.aspx'; return false;" />
</asp:Panel>
<asp:Panel ID="pnlAddEditbelroLorEntry" runat="server" Visible="false" />
