<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="keys.aspx.vb" Inherits="BelroLor.key_list" %>
<%-- The keys (categories) of one level (?keylevel=1|2|3), listed in keysmain.aspx; ?del=1&keyid=N removes
     one (administrators only). A row chosen calls the frame page's cmdSelect. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Keys</title>
    <script type="text/javascript">
        function cmdSelect(row, intKeyID, strKeyName) {
            if (parent && parent.cmdKeySelected) parent.cmdKeySelected(intKeyID, strKeyName);
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <asp:DataGrid ID="dgKeys" runat="server" AutoGenerateColumns="false" ShowHeader="false" CssClass="table" OnItemDataBound="CheckKey">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblKeyName" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
