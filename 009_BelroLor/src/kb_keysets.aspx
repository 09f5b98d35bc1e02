<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="kb_keysets.aspx.vb" Inherits="BelroLor.kb_keysets" %>
<%-- A knowledge base article's key sets (?articleid): the queue and three categories it is found under from a call
     (kb_keysetssearch.aspx). manage_article.aspx posts articleid, queueid, key1-3 here to add one; a double-click
     removes the chosen one (delmode=1, kbkeysetid). Each post comes back to kb_keysets.aspx?articleid. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Key Sets</title>
    <script type="text/javascript">
        var gRow = null;
        function cmdRecordClick(objRow, intKBKeySetID) {
            if (gRow) gRow.className = "";
            gRow = objRow; objRow.className = "selected";
        }
        function cmdRecordDblClick(objRow, intKBKeySetID) {
            if (!confirm("Remove this key set?")) return;
            var f = document.getElementById("frmKeySet");
            f.delmode.value = "1";
            f.kbkeysetid.value = intKBKeySetID;
            f.submit();
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:DataGrid ID="dgKBKeySets" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckKBKeySet">
            <Columns>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="QueueName" />
                <asp:BoundColumn DataField="PrimaryKey" />
                <asp:BoundColumn DataField="SecondaryKey" />
                <asp:BoundColumn DataField="TertiaryKey" />
            </Columns>
        </asp:DataGrid>
    </form>
    <form id="frmKeySet" method="post" action="kb_keysets.aspx">
        <input type="hidden" name="articleid" value="<%= Val(Request.QueryString("articleid")) %>" />
        <input type="hidden" name="queueid" value="0" />
        <input type="hidden" name="key1" value="0" />
        <input type="hidden" name="key2" value="0" />
        <input type="hidden" name="key3" value="0" />
        <input type="hidden" name="delmode" value="0" />
        <input type="hidden" name="kbkeysetid" value="0" />
    </form>
</body>
</html>
