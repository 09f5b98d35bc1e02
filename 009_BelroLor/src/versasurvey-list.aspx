<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="versasurvey-list.aspx.vb" Inherits="BelroLor.versasurvey_list" %>
<%-- The published surveys by first letter (?alpha, 27 = all). Listed in survey_main.aspx. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Surveys</title>
    <script type="text/javascript">
        function cmdSelect(row, intID, strTitle) { if (parent && parent.cmdItemSelected) parent.cmdItemSelected(intID, strTitle); }
        function cmdAlpha(intAlpha) { window.location = "versasurvey-list.aspx?alpha=" + intAlpha; }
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
        <asp:DataGrid ID="dgSurveys" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckSurvey">
            <Columns>
                <asp:BoundColumn DataField="FormID" HeaderText="Survey" />
                <asp:BoundColumn DataField="FormName" HeaderText="Name" />
                <asp:TemplateColumn HeaderText="Last Updated"><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
