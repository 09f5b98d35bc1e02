<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="changerequest_action_log.aspx.vb" Inherits="BelroLor.changerequest_action_log" EnableEventValidation="false" %>
<%-- A change request's history (?changerequestid&linkid&almode&orderbyid), the twin of action_log.aspx: its audit entries a page at a time, sorted
     by a column's header; a double click opens an entry (changerequest_action_details.aspx), the row's menu marks it (flag 1-7,
     8 clear, 9 unread, 16 read, 14 for review, 10 resend an e-mail) by posting hdnActionCount and hdnMarkAs. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>History</title>
    <script type="text/javascript">
        var gActionCount = "0";
        function post() { document.Form1.submit(); }
        function cmdSort(intOrderBy) { document.Form1.txtOrderByID.value = intOrderBy; post(); }
        function cmdPage(intDir) { document.Form1.txtDir.value = intDir; post(); }
        function cmdMarkAs(intMarkAs) {
            document.Form1.hdnActionCount.value = gActionCount;
            document.Form1.hdnMarkAs.value = intMarkAs;
            post();
        }
        var gSelectedRow = null;
        function cmdRecordClick(row, strActionCount) {
            if (gSelectedRow) gSelectedRow.className = gSelectedRow.className.replace(" selected", "");
            row.className += " selected"; gSelectedRow = row; gActionCount = strActionCount;
        }
        function cmdRecordDblClick(row, strActionCount) {
            window.open("changerequest_action_details.aspx?changerequestid=" + document.Form1.hdnChangeRequestID.value + "&actioncount=" + strActionCount, "_blank", "width=800,height=600");
        }
        // The row's menu: the marks the page applies.
        function goContext(row, strActionCount, intActionID) {
            cmdRecordClick(row, strActionCount);
            var d = document.getElementById("divMarks");
            d.style.display = "";
        }
        function init() {
            var r = document.Form1.hdnResent.value;
            if (r == "1") alert("The e-mail has been queued to be sent again.");
            else if (r == "-1") alert("This entry cannot be resent.");
            document.Form1.hdnResent.value = "0";
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnChangeRequestID" runat="server" />
        <input type="hidden" id="hdnActionCount" runat="server" />
        <input type="hidden" id="hdngActionCount" runat="server" />
        <input type="hidden" id="hdnLinkID" runat="server" />
        <input type="hidden" id="hdnALMode" runat="server" />
        <input type="hidden" id="hdnMarkAs" runat="server" />
        <input type="hidden" id="hdnResent" runat="server" />
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" />

        <table id="tblPager" runat="server" class="toolbar"><tr><td>
            <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="cmdPage(-1);" />
            <select id="lstPageNum" runat="server" onchange="post();"></select>
            <input type="button" id="btnNext" runat="server" value="&gt;" onclick="cmdPage(1);" />
            Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
            (<asp:Label ID="lblNumRecords" runat="server" /> entries)
        </td></tr></table>
        <div id="divMarks" class="toolbar" style="display:none">
            Mark: <a href="javascript:cmdMarkAs(1);">flag</a> | <a href="javascript:cmdMarkAs(8);">clear flag</a>
            | <a href="javascript:cmdMarkAs(16);">read</a> | <a href="javascript:cmdMarkAs(9);">unread</a>
            | <a href="javascript:cmdMarkAs(14);">for review</a> | <a href="javascript:cmdMarkAs(10);">resend</a>
        </div>

        <asp:DataGrid ID="dgActionLog" runat="server" EnableViewState="false" AutoGenerateColumns="false" OnItemDataBound="CheckActionLog" CssClass="grid" GridLines="None" CellPadding="3">
            <HeaderStyle CssClass="gridheader" />
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgEmailUpdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgAttachment" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgFlag" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgForReview" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Date"><ItemTemplate><asp:Label ID="lblActionDate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Event"><ItemTemplate><asp:Label ID="lblDetails" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Description"><ItemTemplate><%# Server.HtmlEncode("" & Eval("Description")) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Performed By"><ItemTemplate><%# Eval("UserID") %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="From"><ItemTemplate><%# Server.HtmlEncode("" & Eval("MailFrom")) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="To"><ItemTemplate><%# Server.HtmlEncode("" & Eval("MailTo")) %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Cc"><ItemTemplate></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Subject"><ItemTemplate><%# Server.HtmlEncode("" & Eval("Subject")) %></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Literal ID="ltSysMsg" runat="server" />
    </form>
</body>
</html>
