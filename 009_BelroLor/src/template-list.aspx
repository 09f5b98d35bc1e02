<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="template-list.aspx.vb" Inherits="BelroLor.template_list" %>
<%-- The record templates of one type (?recordtypeid=1 calls|4 problems|8 change requests [&alpha=1..27]),
     listed in templatemain.aspx; ?del=1&templateid=N removes one (administrators only). A row chosen calls
     the frame page's cmdTemplateSelected. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Templates</title>
    <script type="text/javascript">
        function cmdSelect(row, intTemplateID, strName) {
            if (parent && parent.cmdTemplateSelected) parent.cmdTemplateSelected(intTemplateID, strName);
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <asp:DataGrid ID="dgTemplates" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckTemplate">
            <Columns>
                <asp:BoundColumn DataField="TemplateName" HeaderText="Template" />
                <asp:TemplateColumn HeaderText="Forms / tasks / schedules"><ItemTemplate>
                    <asp:Image ID="imgForm" runat="server" AlternateText="forms" ImageUrl="images/form.gif" />
                    <asp:Image ID="imgTask" runat="server" AlternateText="tasks" ImageUrl="images/task.gif" />
                    <asp:Image ID="imgSchedule" runat="server" AlternateText="schedules" ImageUrl="images/schedule.gif" />
                </ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Last updated"><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
