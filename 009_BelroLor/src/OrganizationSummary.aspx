<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="OrganizationSummary.aspx.vb" Inherits="BelroLor.OrganizationSummary" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Organisation summary</title>

    <script type="text/javascript">

        // The boxes choose what the summary lists (notes, contacts, addresses, contracts, private ones too):
        // ticking one shows the summary again with it.
        function cmdRefresh() {
            document.Form1.submit();
        }

        function cmdPrint() {
            window.print();
        }

        function init() {
            if (document.Form1.hdnPrint.value == "1") window.print();
        }

    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnPrint" runat="server" />
        <input type="hidden" id="hdnOrganizationID" runat="server" />

        <table class="form-table" style="width:100%">
            <tr><td rowspan="6" style="width:180px;vertical-align:top">
                    <img id="imgOrganization" runat="server" alt="" src='<%# "GetOrganizationLogo.aspx?OrganizationID=" & Server.UrlEncode(hdnOrganizationID.Value) & "&iWidth=170" %>' onerror="this.style.display='none'" /></td>
                <td colspan="2" class="headingText"><%# Server.HtmlEncode("" & oOrganizationDetails.Name1) %> <%# Server.HtmlEncode("" & oOrganizationDetails.Name2) %></td></tr>
            <tr><td>Description</td><td><%# Server.HtmlEncode("" & oOrganizationDetails.Description) %></td></tr>
            <tr><td>Address</td><td><%# Server.HtmlEncode("" & oOrganizationAddress.Address1) %> <%# Server.HtmlEncode("" & oOrganizationAddress.Address2) %> <%# Server.HtmlEncode("" & oOrganizationAddress.City) %> <%# Server.HtmlEncode("" & oOrganizationAddress.Zip) %></td></tr>
            <tr><td>Telephone</td><td><%# Server.HtmlEncode("" & oOrganizationAddress.Telephone1) %></td></tr>
            <tr><td>E-mail</td><td><%# Server.HtmlEncode("" & oOrganizationAddress.EmailAddress1) %></td></tr>
            <tr><td>Web site</td><td><%# Server.HtmlEncode("" & oOrganizationAddress.WebSiteURL) %></td></tr>
        </table>
        <table class="form-table" style="width:100%">
            <tr><td rowspan="3" style="width:120px;vertical-align:top">
                    <img id="imgContactPhoto" runat="server" alt="" src='<%# "GetContactPhoto.aspx?ContactID=" & oOrganizationDetails.PrimaryContactID.ToString & "&iWidth=100" %>' onerror="this.style.display='none'" /></td>
                <td>Primary contact</td><td><%# Server.HtmlEncode("" & oContactDetails.Salutation) %> <%# Server.HtmlEncode("" & oContactDetails.FirstName) %> <%# Server.HtmlEncode("" & oContactDetails.LastName) %></td></tr>
            <tr><td>Telephone</td><td><%# Server.HtmlEncode("" & oContactAddress.Telephone1) %></td></tr>
            <tr><td>E-mail</td><td><%# Server.HtmlEncode("" & oContactAddress.EmailAddress1) %></td></tr>
        </table>

        <div class="toolbar">
            <input type="checkbox" id="chkNotes" runat="server" onclick="cmdRefresh();" /> Notes
            <input type="checkbox" id="chkContacts" runat="server" onclick="cmdRefresh();" /> Contacts
            <input type="checkbox" id="chkAddresses" runat="server" onclick="cmdRefresh();" /> Addresses
            <input type="checkbox" id="chkContracts" runat="server" onclick="cmdRefresh();" /> Contracts
            <input type="checkbox" id="chkPrivate" runat="server" onclick="cmdRefresh();" /> Private
            <input type="button" id="btnPrint" runat="server" value="Print" onclick="cmdPrint();" />
        </div>

        <table id="tblNotes" runat="server" class="form-table" style="width:100%"><tr><th>Notes</th></tr><tr><td><asp:Label ID="lblNotes" runat="server" /></td></tr></table>
        <table id="tblContacts" runat="server" class="form-table" style="width:100%"><tr><th>Contacts</th></tr><tr><td><asp:Label ID="lblContacts" runat="server" /></td></tr></table>
        <table id="tblAddresses" runat="server" class="form-table" style="width:100%"><tr><th>Addresses</th></tr><tr><td><asp:Label ID="lblAddresses" runat="server" /></td></tr></table>
        <table id="tblContracts" runat="server" class="form-table" style="width:100%"><tr><th>Contracts</th></tr><tr><td><asp:Label ID="lblContracts" runat="server" /></td></tr></table>
    </form>
</body>
</html>
