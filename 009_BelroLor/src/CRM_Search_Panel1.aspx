<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CRM_Search_Panel1.aspx.vb" Inherits="BelroLor.CRM_Search_Panel1" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Contacts</title>

    <script type="text/javascript">

        // Hands the chosen contact to the form that opened the lookup (its cmdSetContact when it has one,
        // else its requester fields by name), then closes the lookup.
        function cmdSelect(objRow, strCompanyID, strContactID, strOrgNumber, strEmail) {
            var w = window.top.opener;
            var f = document.Form1;
            if (w && !w.closed) {
                if (typeof w.cmdSetContact == "function") {
                    w.cmdSetContact(f.txtMode.value, f.txtRec.value, strCompanyID, strContactID, strOrgNumber, strEmail);
                } else {
                    var of = w.document.forms[0], p = f.txtMode.value == "2" ? "txt" : "txtReq";
                    if (of[p + "CompanyID"]) of[p + "CompanyID"].value = strCompanyID;
                    if (of[p + "ContactID"]) of[p + "ContactID"].value = strContactID;
                    if (of[p + "Email"]) of[p + "Email"].value = strEmail;
                }
                window.top.close();
            }
        }

    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtMode" runat="server" />
        <input type="hidden" id="txtRec" runat="server" />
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
