<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="group_list.aspx.vb" Inherits="BelroLor.group_list" %>
<%-- The skill groups, listed in groupmain.aspx; ?del=1&groupid=N removes one (administrators only). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor</title>
    <script type="text/javascript">
        function cmdSelect(row, intID, strName) {
            if (parent && parent.cmdItemSelected) parent.cmdItemSelected(intID, strName);
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <asp:DataGrid ID="dgGroups" runat="server" AutoGenerateColumns="false" ShowHeader="false" CssClass="table" OnItemDataBound="CheckGroup">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblGroupName" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
