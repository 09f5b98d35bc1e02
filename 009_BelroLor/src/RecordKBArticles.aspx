<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="RecordKBArticles.aspx.vb" Inherits="BelroLor.RecordKBArticles" %>
<%-- Knowledge base articles linked to a record (?parenttypeid: 1 call, 2 task, 0 an article's links; ?parentid):
     Add links the article (or call) numbered in txtAdd (hdnAdd=1), or the one chosen in the categories' search
     (kb_keysetssearch.aspx?kbmode=1); a double-click removes the link (hdnDelete). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Linked Articles</title>
    <script type="text/javascript">
        var gRow = null;
        function cmdRecordClick(objRow, intRecID, intRecordTypeID) {
            if (gRow) gRow.className = "";
            gRow = objRow; objRow.className = "selected";
        }
        function cmdRecordDblClick(objRow, intRecID, intRecordTypeID) {
            if (!confirm("Remove this link?")) return;
            document.Form1.hdnDelete.value = intRecID;
            document.Form1.submit();
        }
        function cmdAdd() {
            var f = document.Form1;
            if (!/^\d+$/.test(f.txtAdd.value)) { alert("Enter the number to link."); return; }
            f.hdnParentLinkTypeID.value = f.lstLinkType.value;
            f.hdnAdd.value = "1";
            f.submit();
        }
        function cmdSearch() { window.open("kb_keysetssearch.aspx?kbmode=1", "_blank", "width=700,height=500"); }
        function cmdArticleSelected(intArticleID) { document.Form1.txtAdd.value = intArticleID; cmdAdd(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnParentTypeID" runat="server" />
        <input type="hidden" id="hdnParentLinkTypeID" runat="server" value="0" />
        <input type="hidden" id="hdnParentID" runat="server" />
        <input type="hidden" id="hdnAdd" runat="server" value="0" />
        <input type="hidden" id="hdnDelete" runat="server" value="0" />
        <p>
            <select id="lstLinkType" runat="server"></select>
            <input type="text" id="txtAdd" runat="server" size="8" />
            <input type="button" id="btnAdd" runat="server" class="btn" value="Add" onclick="cmdAdd();" />
            <input type="button" class="btn" value="Search" onclick="cmdSearch();" />
        </p>
        <asp:DataGrid ID="dgRecords" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckRecord">
            <Columns>
                <asp:TemplateColumn HeaderText="Type"><ItemTemplate><asp:Label ID="lblRecordType" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="RecID" HeaderText="Number" />
                <asp:BoundColumn DataField="Title" HeaderText="Title" />
                <asp:TemplateColumn HeaderText="Created"><ItemTemplate><asp:Label ID="lblEntered" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
