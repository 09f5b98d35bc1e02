<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="queue_list.aspx.vb" Inherits="BelroLor.queue_list" %>
<%-- The queues, listed in queuemain.aspx; ?del=1&queueid=N removes one (administrators only). --%>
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
        <asp:DataGrid ID="dgQueues" runat="server" AutoGenerateColumns="false" ShowHeader="false" CssClass="table" OnItemDataBound="CheckQueue">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblQueueName" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
