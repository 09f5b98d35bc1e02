<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Form_List.aspx.vb" Inherits="BelroLor.Form_List" %>
<%-- The forms by first letter (?alpha, 27 = all); ?del=1&formid=N removes one. Listed in FormMain.aspx. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Forms</title>
    <script type="text/javascript">
        function cmdSelect(row, intID, strTitle) { if (parent && parent.cmdItemSelected) parent.cmdItemSelected(intID, strTitle); }
        function cmdAlpha(intAlpha) { window.location = "Form_List.aspx?alpha=" + intAlpha; }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <p>
            <script type="text/javascript">
                for (var i = 1; i <= 26; i++) document.write('<a href="javascript:cmdAlpha(' + i + ');">' + String.fromCharCode(64 + i) + '</a> ');
            </script>
            <a href="javascript:cmdAlpha(27);">All</a>
        </p>
        <asp:DataGrid ID="dgForms" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckForm">
            <Columns>
                <asp:BoundColumn DataField="FormID" HeaderText="Form" />
                <asp:BoundColumn DataField="FormName" HeaderText="Name" />
                <asp:TemplateColumn HeaderText="Last Updated"><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
