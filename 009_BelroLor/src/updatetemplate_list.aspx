<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="updatetemplate_list.aspx.vb" Inherits="BelroLor.updatetemplate_list" %>
<%-- The update (reply/e-mail) templates whose names start with a letter (?alpha=1..26, 27 = all), listed in
     updatetemplatemain.aspx; ?del=1&templateid=N removes one (administrators only). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Update templates</title>
    <script type="text/javascript">
        function cmdSelect(row, intTemplateID, strName) {
            if (parent && parent.cmdTemplateSelected) parent.cmdTemplateSelected(intTemplateID, strName);
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <asp:DataGrid ID="dgTemplates" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckTemplate">
            <Columns>
                <asp:BoundColumn DataField="TemplateName" HeaderText="Template" />
                <asp:TemplateColumn HeaderText="Last updated"><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
