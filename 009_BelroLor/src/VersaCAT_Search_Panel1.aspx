<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="VersaCAT_Search_Panel1.aspx.vb" Inherits="BelroLor.versaCAT_Search_Panel1" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Client access contacts</title>

    <script type="text/javascript">

        // Opens the chosen client-access contact (its portal account and details) on VersaCAT.Contacts.aspx.
        function cmdSelect(objRow, strRecNum) {
            var rows = objRow.parentNode.rows;
            for (var i = 0; i < rows.length; i++) rows[i].className = rows[i].className.replace(" selectedRow", "");
            objRow.className += " selectedRow";
            window.open("VersaCAT.Contacts.aspx?recnum=" + encodeURIComponent(strRecNum), "_blank", "width=700,height=600");
        }

    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <p class="headingText"><asp:Label ID="txtHeader" runat="server" /></p>
        <asp:DataGrid ID="dgContacts" runat="server" AutoGenerateColumns="false" OnItemDataBound="CheckContact"
            CssClass="datagrid" GridLines="None" Width="100%" ShowHeader="false">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="lblContact" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
