<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ChangeRequestPolicies_list.aspx.vb" Inherits="BelroLor.ChangeRequestPolicies_list" %>
<%-- The approval policies whose names start with a letter (?alpha=1..26, 27 = all; ?orderbyid sorts), listed in
     ChangeRequestPolicies.aspx; ?del=1&policyid=N removes one (module 13, administrators). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor</title>
    <script type="text/javascript">
        function cmdSelect(row, intID, strName) {
            if (parent && parent.cmdItemSelected) parent.cmdItemSelected(intID, strName);
        }
        function cmdSort(intOrderByID) {
            window.location = "ChangeRequestPolicies_list.aspx?alpha=" + document.form1.hdnAlpha.value + "&orderbyid=" + intOrderByID;
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnQueueID" runat="server" />
        <input type="hidden" id="hdnAlpha" runat="server" />
        <asp:DataGrid ID="dgPolicies" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckPolicy">
            <Columns>
                <asp:TemplateColumn><ItemTemplate></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="PolicyID" />
                <asp:BoundColumn DataField="PolicyName" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lastupdated" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="PolicyStatus" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
