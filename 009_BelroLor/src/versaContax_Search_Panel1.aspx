<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="versaContax_Search_Panel1.aspx.vb" Inherits="BelroLor.versaContax_Search_Panel1" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Contacts</title>

    <script type="text/javascript">

        // Shows the chosen contact with its commands (versaContax_Search_Panel2.aspx) in the lookup's details
        // frame; on its own (no such frame) the results panel opens it in its place.
        function cmdSelect(objRow, strCompanyID, strContactID, strOrgNumber, strEmail) {
            var f = document.Form1;
            var rows = objRow.parentNode.rows;
            for (var i = 0; i < rows.length; i++) rows[i].className = rows[i].className.replace(" selectedRow", "");
            objRow.className += " selectedRow";
            var strUrl = "versaContax_Search_Panel2.aspx?mode=" + f.txtMode.value + "&rec=" + f.txtRec.value + "&companyid=" + encodeURIComponent(strCompanyID) +
                "&contactid=" + encodeURIComponent(strContactID) + "&companynum=" + encodeURIComponent(strOrgNumber);
            var d = window.parent != window ? window.parent.frames["frmDetails"] : null;
            if (d) d.location = strUrl; else window.location = strUrl;
        }

        // The letter links: the contacts whose surname starts with the letter.
        function cmdAlpha(strAlpha) {
            var f = document.Form1;
            window.location = "versaContax_Search_Panel1.aspx?alpha=" + strAlpha + "&mode=" + f.txtMode.value + "&rec=" + f.txtRec.value;
        }

    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtMode" runat="server" />
        <input type="hidden" id="txtRec" runat="server" />
        <input type="hidden" id="hdnAlpha" runat="server" />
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
