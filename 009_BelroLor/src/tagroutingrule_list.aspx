<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="tagroutingrule_list.aspx.vb" Inherits="BelroLor.tagroutingrule_list" %>
<%-- The tag routing rules whose names start with a letter (?alpha=1..26; 27 = all, in the order they are
     applied, with the order column), listed in tagroutingrulemain.aspx; ?del=1&ruleid=N removes one, and a post
     of ruleid/ruleorder with swapruleid/swapruleorder (cmdMove) swaps two rules' places (administrators only). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor</title>
    <script type="text/javascript">
        function cmdSelect(row, intID, strName, intOrder) {
            var f = document.forms[0];
            f.ruleRowIndex.value = row.rowIndex;
            f.ruleid.value = intID;
            f.rulename.value = strName;
            f.ruleorder.value = intOrder;
            if (parent && parent.cmdItemSelected) parent.cmdItemSelected(intID, strName);
        }
        // Up (-1) or Down (1): the chosen rule changes places with its neighbour in the list.
        function cmdMove(intDir) {
            var f = document.forms[0], tbl = document.getElementById("dgRules");
            if (f.ruleid.value == "" || !tbl) return;
            var row = tbl.rows[parseInt(f.ruleRowIndex.value, 10) + intDir];
            if (!row || !row.getAttribute("onclick")) return;
            var m = /cmdSelect\(this, '(\d+)', '.*', '(-?\d+)'\);$/.exec(row.getAttribute("onclick"));
            if (!m) return;
            f.swapruleid.value = m[1];
            f.swapruleorder.value = m[2];
            f.submit();
        }
    </script>
</head>
<body>
    <form id="sysroute" runat="server">
        <input type="hidden" id="ruleRowIndex" runat="server" />
        <input type="hidden" id="ruleid" runat="server" />
        <input type="hidden" id="rulename" runat="server" />
        <input type="hidden" id="ruleorder" runat="server" />
        <input type="hidden" id="swapruleid" runat="server" />
        <input type="hidden" id="swapruleorder" runat="server" />
        <asp:DataGrid ID="dgRules" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckRule" EnableViewState="false">
            <Columns>
                <asp:TemplateColumn HeaderText="Active"><ItemTemplate><asp:Image ID="imgStatus" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="TagRoutingName" HeaderText="Name" />
                <asp:TemplateColumn HeaderText="Last updated"><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="TagRoutingID" HeaderText="ID" />
                <asp:TemplateColumn />
                <asp:BoundColumn DataField="TagRoutingOrder" HeaderText="Order" />
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
