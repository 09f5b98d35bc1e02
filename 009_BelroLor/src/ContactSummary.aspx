<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ContactSummary.aspx.vb" Inherits="BelroLor.ContactSummary" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Contact summary</title>

    <script type="text/javascript">

        // The boxes choose what the summary lists (notes, organisations, addresses, contracts, private ones too):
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
        <input type="hidden" id="hdnContactID" runat="server" />
        <input type="hidden" id="hdnOrganizationID" runat="server" />

        <table class="form-table" style="width:100%">
            <tr><td rowspan="8" style="width:180px;vertical-align:top"><img id="imgContactPhoto" runat="server" alt="" /></td>
                <td colspan="2" class="headingText"><%# Server.HtmlEncode("" & oContactDetails.Salutation) %> <%# Server.HtmlEncode("" & oContactDetails.FirstName) %> <%# Server.HtmlEncode("" & oContactDetails.MiddleName) %> <%# Server.HtmlEncode("" & oContactDetails.LastName) %></td></tr>
            <tr><td>Known as</td><td><%# Server.HtmlEncode("" & oContactDetails.KnownAs) %></td></tr>
            <tr><td>Organisation</td><td><%# Server.HtmlEncode("" & oBusinessDetails.Name1) %><%# Server.HtmlEncode("" & oContactDetails.OrganizationName) %></td></tr>
            <tr><td>Job title</td><td><%# Server.HtmlEncode("" & oBusinessDetails.JobTitle) %></td></tr>
            <tr><td>Business address</td><td><%# Server.HtmlEncode("" & oAddressDetails1.Address1) %> <%# Server.HtmlEncode("" & oAddressDetails1.Address2) %> <%# Server.HtmlEncode("" & oAddressDetails1.City) %> <%# Server.HtmlEncode("" & oAddressDetails1.Zip) %></td></tr>
            <tr><td>Telephone</td><td><%# Server.HtmlEncode("" & oAddressDetails1.Telephone1) %></td></tr>
            <tr><td>E-mail</td><td><%# Server.HtmlEncode("" & oAddressDetails1.EmailAddress1) %></td></tr>
            <tr><td>Home address</td><td><%# Server.HtmlEncode("" & oAddressDetails2.Address1) %> <%# Server.HtmlEncode("" & oAddressDetails2.City) %> <%# Server.HtmlEncode("" & oAddressDetails2.Zip) %> <%# Server.HtmlEncode("" & oAddressDetails2.Telephone1) %></td></tr>
        </table>

        <div class="toolbar">
            <input type="checkbox" id="chkNotes" runat="server" onclick="cmdRefresh();" /> Notes
            <input type="checkbox" id="chkOrganizations" runat="server" onclick="cmdRefresh();" /> Organisations
            <input type="checkbox" id="chkAddresses" runat="server" onclick="cmdRefresh();" /> Addresses
            <input type="checkbox" id="chkContracts" runat="server" onclick="cmdRefresh();" /> Contracts
            <input type="checkbox" id="chkPrivate" runat="server" onclick="cmdRefresh();" /> Private
            <input type="button" id="btnPrint" runat="server" value="Print" onclick="cmdPrint();" />
        </div>

        <table id="tblNotes" runat="server" class="form-table" style="width:100%"><tr><th>Notes</th></tr><tr><td><asp:Label ID="lblNotes" runat="server" /></td></tr></table>
        <table id="tblOrganizations" runat="server" class="form-table" style="width:100%"><tr><th>Organisations</th></tr><tr><td><asp:Label ID="lblOrganizations" runat="server" /></td></tr></table>
        <table id="tblAddresses" runat="server" class="form-table" style="width:100%"><tr><th>Addresses</th></tr><tr><td><asp:Label ID="lblAddresses" runat="server" /></td></tr></table>
        <table id="tblContracts" runat="server" class="form-table" style="width:100%"><tr><th>Contracts</th></tr><tr><td><asp:Label ID="lblContracts" runat="server" /></td></tr></table>
    </form>
</body>
</html>
