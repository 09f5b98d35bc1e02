<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="list.aspx.vb" Inherits="BelroLor.events_list" %>
<%-- The events (all for an administrator, else those of ?queueid), by first letter (?alpha, 27 = all), sorted by
     ?orderbyid (signed); ?del=1&eventid=N removes one. Listed in eventsmain.aspx. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Events</title>
    <script type="text/javascript">
        function cmdSelect(row, intID, strTitle) {
            if (parent && parent.cmdItemSelected) parent.cmdItemSelected(intID, strTitle);
        }
        function cmdSort(intOrderByID) {
            var f = document.Form1;
            window.location = "list.aspx?queueid=" + f.hdnQueueID.value + "&alpha=" + f.hdnAlpha.value + "&orderbyid=" + intOrderByID;
        }
        function cmdAlpha(intAlpha) {
            window.location = "list.aspx?queueid=" + document.Form1.hdnQueueID.value + "&alpha=" + intAlpha;
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnQueueID" runat="server" />
        <input type="hidden" id="hdnAlpha" runat="server" />
        <p>
            <script type="text/javascript">
                for (var i = 1; i <= 26; i++) document.write('<a href="javascript:cmdAlpha(' + i + ');">' + String.fromCharCode(64 + i) + '</a> ');
            </script>
            <a href="javascript:cmdAlpha(27);">All</a>
        </p>
        <asp:DataGrid ID="dgEvents" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="CheckEvents">
            <Columns>
                <asp:TemplateColumn><ItemTemplate>&nbsp;</ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="EventID" />
                <asp:BoundColumn DataField="EventTitle" />
                <asp:BoundColumn DataField="QueueName" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="startdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="enddate" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
