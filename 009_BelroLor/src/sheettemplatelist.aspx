<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="sheettemplatelist.aspx.vb" Inherits="BelroLor.versaSheetTemplateList" %>
<%-- Sheet templates (module 11) by first letter (?alpha, 27 = all); ?del=1&templateid=N removes one. A click hands the
     template to the opener (sheetmain.aspx's Open Template), a double-click opens it in sheetmain.aspx. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Sheet Templates</title>
    <script type="text/javascript">
        var gID = 0;
        function cmdSelect(row, intID, strName) {
            gID = intID;
            if (parent && parent.cmdItemSelected) parent.cmdItemSelected(intID, strName);
            else if (window.opener && window.opener.cmdTemplateSelected) { window.opener.cmdTemplateSelected(intID, strName); window.close(); }
        }
        function cmdAlpha(intAlpha) { window.location = "sheettemplatelist.aspx?alpha=" + intAlpha; }
        function cmdRemove() { if (gID != 0 && confirm("Remove this template?")) window.location = "sheettemplatelist.aspx?alpha=27&del=1&templateid=" + gID; }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <p>
            <script type="text/javascript">
                for (var i = 1; i <= 26; i++) document.write('<a href="javascript:cmdAlpha(' + i + ');">' + String.fromCharCode(64 + i) + '</a> ');
            </script>
            <a href="javascript:cmdAlpha(27);">All</a>
            <input type="button" class="btn" value="Remove" onclick="cmdRemove();" />
        </p>
        <asp:DataGrid ID="dgTemplates" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckTemplate">
            <Columns>
                <asp:BoundColumn DataField="SheetTemplateID" HeaderText="Template" />
                <asp:BoundColumn DataField="SheetTemplateName" HeaderText="Name" />
                <asp:TemplateColumn HeaderText="Last Updated"><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
