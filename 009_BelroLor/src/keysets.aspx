<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="keysets.aspx.vb" Inherits="BelroLor.keysets" EnableViewState="false" EnableEventValidation="false" %>
<%-- The key sets of a queue (?queueid=N), shown in keysets_main.aspx. The editor posts this form with
     queueid, key1-3, priority, templateid, updatetemplateid and message (add or update), keysetid with
     delmode=1 (remove) or sourcequeueid (copy another queue's key sets); the page then reloads. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Key sets</title>
    <script type="text/javascript">
        // A row chosen: the editor shows its values.
        function cmdRecordClick(row, q, t, k1, k2, k3, p, t2, ut) {
            if (parent && parent.cmdShowKeySet) parent.cmdShowKeySet(q, k1, k2, k3, p, t, ut);
        }
        function cmdRecordDblClick(row, q, t, k1, k2, k3, p, t2, ut) { cmdRecordClick(row, q, t, k1, k2, k3, p, t2, ut); }

        // Posts this page's form with the given values.
        function cmdPost(oValues) {
            var f = document.Form1;
            for (var k in oValues) f.elements[k].value = oValues[k];
            f.submit();
        }
        function cmdDelete(intKeySetID) {
            if (confirm("Remove this key set?")) cmdPost({ queueid: "<%= Request.QueryString("queueid") %>", keysetid: intKeySetID, delmode: "1" });
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" name="queueid" value="0" /><input type="hidden" name="key1" value="0" />
        <input type="hidden" name="key2" value="0" /><input type="hidden" name="key3" value="0" />
        <input type="hidden" name="priority" value="0" /><input type="hidden" name="templateid" value="0" />
        <input type="hidden" name="updatetemplateid" value="0" /><input type="hidden" name="message" value="" />
        <input type="hidden" name="sourcequeueid" value="0" /><input type="hidden" name="delmode" value="0" />
        <input type="hidden" name="keysetid" value="0" />
        <asp:DataGrid ID="dgKeySets" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckTemplate">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><a href="javascript:cmdDelete(<%# Eval("KeySetID") %>);" title="Remove">x</a></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="PrimaryKey" />
                <asp:BoundColumn DataField="SecondaryKey" />
                <asp:BoundColumn DataField="TertiaryKey" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblPriority" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblTemplateName" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Update Template"><ItemTemplate><asp:Label ID="lblUpdateTemplateName" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
