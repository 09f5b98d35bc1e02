<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="RecordLinks.aspx.vb" Inherits="BelroLor.RecordLinks" EnableEventValidation="false" %>
<%-- A record's linked records (?recordid=N&recordtypeid=1|4|8), kept in both directions in tbl_RecordLinks:
     Add links the record of the chosen type and number, Remove (per row) unlinks it. An archived record
     (status 9) shows the list only. Paging posts txtDir (±1) or txtPageNum. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Linked records</title>
    <script type="text/javascript">
        function isNotReadonly() { return document.getElementById("tblLinksHeader") != null; }
        function cmdPage(intDir) { document.Form1.txtDir.value = intDir; document.Form1.submit(); }
        function cmdRecordClick(row, intID, intTypeID) { }
        function cmdRecordDblClick(row, intID, intTypeID) {
            var strUrl = { 1: "manage_call_rich.aspx?callid=", 4: "manage_problem_rich.aspx?problemid=", 8: "manage_changerequest_rich.aspx?changerequestid=" }[intTypeID];
            if (strUrl) window.open(strUrl + intID, "_blank");
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtRecordID" runat="server" />
        <input type="hidden" id="txtRecordTypeID" runat="server" />
        <input type="hidden" id="txtRemove" runat="server" />
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" />
        <table id="tblLinksHeader" runat="server">
            <tr><td>Link to <select id="lstRecordType" runat="server"></select> number <input type="text" id="txtRecordNumber" runat="server" size="10" />
                <asp:Button ID="btnAdd" runat="server" Text="Add" /></td></tr>
        </table>
        <asp:DataGrid ID="dgLinks" runat="server" EnableViewState="false" AutoGenerateColumns="false" OnItemDataBound="CheckLink" CssClass="grid" GridLines="None" CellPadding="2">
            <Columns>
                <asp:BoundColumn DataField="RecordLinkID" HeaderText="Number" />
                <asp:TemplateColumn HeaderText="Type"><ItemTemplate><input type="hidden" id="hdnRecordLinkTypeID" runat="server" /><%# Choose(CInt(DataBinder.Eval(Container.DataItem, "RecordLinkTypeID")) \ 4 + 1, "Call", "Problem", "Change request") %></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Logged"><ItemTemplate><asp:Label ID="loggeddate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Due"><ItemTemplate><asp:Label ID="duedate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn Visible="false" />
                <asp:TemplateColumn Visible="false" />
                <asp:ButtonColumn ButtonType="PushButton" Text="Remove" CommandName="RemoveLink" />
            </Columns>
        </asp:DataGrid>
        <table id="tblPager" runat="server">
            <tr><td>Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
                (<asp:Label ID="lblNumRecords" runat="server" /> links)
                <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="cmdPage(-1);" />
                <input type="text" id="txtPageNum" runat="server" size="3" onchange="document.Form1.submit();" />
                <input type="button" id="btnNext" runat="server" value="&gt;" onclick="cmdPage(1);" /></td></tr>
        </table>
    </form>
</body>
</html>
