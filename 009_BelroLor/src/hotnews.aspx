<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="hotnews.aspx.vb" Inherits="BelroLor.HotNews" %>
<%-- Hot news: the published items of the user's queues (or of ?queueid), sorted by ?orderbyid. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Hot News</title>

    <script type="text/javascript">

        function cmdSort(intOrderByID) {
            location.href = "hotnews.aspx?queueid=" + document.Form1.hdnQueueID.value + "&orderbyid=" + intOrderByID;
        }

        // The list in hotnewsmain's frame: the row's item (its NewsID in the date cell's hidden box) is the chosen one.
        function CmdRecordClick(objRow) {
            if (parent && parent.cmdItemSelected) parent.cmdItemSelected(objRow.cells[3].getElementsByTagName("input")[0].value, objRow.cells[0].innerText);
        }

        function cmdRecordDblClick(objRow) {
        }

    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnQueueID" runat="server" value="0" />
        <div class="panel">
            <p class="headingText">Hot News</p>
            <asp:DataGrid ID="dgHotNews" runat="server" AutoGenerateColumns="False" OnItemDataBound="CheckNews" CssClass="grid" Width="100%">
                <Columns>
                    <asp:BoundColumn DataField="NewsTitle" />
                    <asp:BoundColumn DataField="CategoryTitle" />
                    <asp:BoundColumn DataField="NewsItem" />
                    <asp:TemplateColumn>
                        <ItemTemplate><asp:Label ID="daterange" runat="server" /><input type="hidden" value="<%# Eval("NewsID") %>" /></ItemTemplate>
                    </asp:TemplateColumn>
                </Columns>
            </asp:DataGrid>
        </div>
    </form>
</body>
</html>
