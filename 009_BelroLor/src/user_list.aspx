<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="user_list.aspx.vb" Inherits="BelroLor.user_list" %>
<%-- The users whose last names start with a letter (?alpha=1..26, 27 = all; &archived=1 shows archived
     users too), listed in usermain.aspx; ?del=1&userid=N removes one (administrators only). --%>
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
        <asp:DataGrid ID="dgUsers" runat="server" AutoGenerateColumns="false" ShowHeader="false" CssClass="table" OnItemDataBound="CheckUser">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><img id="imgPeople" runat="server" src="images/people1.png" alt="User" /> <asp:Label ID="lblUserFullName" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="Username" />
                <asp:BoundColumn DataField="Email" />
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
