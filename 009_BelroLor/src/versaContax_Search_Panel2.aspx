<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="versaContax_Search_Panel2.aspx.vb" Inherits="BelroLor.versaContax_Search_Panel2" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Contact</title>

    <script type="text/javascript">

        // The contact shown here, as the results panel (versaContax_Search_Panel1.aspx) chose it.
        function qs(strName) {
            var m = new RegExp("[?&]" + strName + "=([^&]*)", "i").exec(window.location.search);
            return m ? decodeURIComponent(m[1]) : "";
        }

        function init() {
        }

        // Hands the contact to the form that opened the lookup: intWhich 1 first requester, 2 second, 3 both
        // (its cmdSetContact when it has one, else its requester fields by name: the CRM's ids are GUIDs, the unmanaged
        // contacts' (module 1) numbers), then closes the lookup.
        function cmdAddContact(intWhich) {
            var w = window.top.opener;
            if (!w || w.closed) return;
            var strCompanyID = qs("companyid"), strContactID = qs("contactid"), strNum = qs("companynum"), strEmail = document.getElementById("spnEmail").innerHTML;
            if (typeof w.cmdSetContact == "function") {
                w.cmdSetContact(intWhich, strCompanyID, strContactID, strNum, strEmail);
            } else {
                var of = w.document.forms[0], prefixes = intWhich == 3 ? ["txt", "txtReq"] : [intWhich == 2 ? "txtReq" : "txt"];
                var g = document.Form1.hdnCRMModule.value == "1" ? "" : "GUID";
                for (var i = 0; i < prefixes.length; i++) {
                    var p = prefixes[i];
                    if (of[p + "CompanyID" + g]) of[p + "CompanyID" + g].value = strCompanyID;
                    if (of[p + "ContactID" + g]) of[p + "ContactID" + g].value = strContactID;
                    if (of[p + "Email"]) of[p + "Email"].value = strEmail;
                }
            }
            window.top.close();
        }

        // Adds an e-mail recipient to the opener's To / Cc / Bcc / fax field (correspondence modes).
        function cmdAddRecipient(strField) {
            var w = window.top.opener, strEmail = document.getElementById("spnEmail").innerHTML;
            if (!w || w.closed || strEmail == "") return;
            var o = w.document.forms[0][strField];
            if (o) o.value = (o.value == "" ? "" : o.value + "; ") + strEmail;
        }

        // Unmanaged contacts (module 1) are edited on versaContax_Contact.aspx, managed ones on ManageContact.aspx.
        function cmdEdit() {
            if (document.Form1.hdnCRMModule.value == "1") window.open("versaContax_Contact.aspx?ContactMode=1&recnum=" + qs("contactid"), "_blank", "width=700,height=500");
            else window.open("ManageContact.aspx?ContactMode=1&ContactID=" + qs("contactid"), "_blank");
        }

        function cmdLinkToCompany() {
            window.open("ManageContact.aspx?ContactMode=1&ContactID=" + qs("contactid") + "&OrganizationID=" + qs("companyid"), "_blank");
        }

        function cmdNewCall() {
            var w = window.top.opener;
            if (w && !w.closed) w.location = "manage_call_rich.aspx?companyid=" + qs("companyid") + "&contactid=" + qs("contactid");
            window.top.close();
        }

        function cmdAdd(strMode, strID) {
            if (document.Form1.hdnCRMModule.value == "1") window.open("versaContax_Contact.aspx?ContactMode=1", "_blank", "width=700,height=500");
            else window.open("ManageContact.aspx?ContactMode=1", "_blank");
        }

        function cmdDelete() {
            if (!confirm("Delete this contact?")) return;
            document.Form1.hdnDeleteContact.value = qs("contactid");
            document.Form1.submit();
        }

        function cmdReset() {
            document.Form1.hdnDeleteContact.value = "";
        }

    </script>
</head>
<body id="pgBody" runat="server">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnCRMModule" runat="server" />
        <input type="hidden" id="hdnDeleteContact" runat="server" />
        <span style="display:none"><asp:Literal ID="ltModuleID" runat="server" /></span>

        <asp:Panel ID="pnlContact1" runat="server">
            <p class="headingText"><%# oSRSContacts.FirstName %> <%# oSRSContacts.Surname %></p>
            <p><%# oSRSContacts.JobTitle %> <%# oSRSContacts.Company %><br /><%# oSRSContacts.Phone %><br /><span id="spnEmail"><%# oSRSContacts.Email %></span></p>
        </asp:Panel>
        <asp:Panel ID="pnlContact2" runat="server">
            <p class="headingText"><%# oVCRMContacts.Salutation %> <%# oVCRMContacts.FirstName %> <%# oVCRMContacts.Surname %></p>
            <table class="form-table">
                <tr><td>Organisation</td><td><%# oVCRMContacts.CompanyName %></td></tr>
                <tr><td>Job title</td><td><%# oVCRMContacts.JobTitle %></td></tr>
                <tr><td>Address</td><td><%# oVCRMContacts.Address1 %> <%# oVCRMContacts.City %> <%# oVCRMContacts.Zip %></td></tr>
                <tr><td>Telephone</td><td><%# oVCRMContacts.Telephone1 %></td></tr>
                <tr><td>E-mail</td><td><span id="spnEmail"><%# oVCRMContacts.EmailAddress1 %></span></td></tr>
            </table>
        </asp:Panel>
        <asp:Panel ID="pnlContact3" runat="server">
            <p class="headingText">Contact</p>
        </asp:Panel>
        <asp:Panel ID="pnlContact4" runat="server">
            <p class="headingText"><%# oMSCRMContacts.FullName %></p>
            <p><%# oMSCRMContacts.JobTitle %> <%# oMSCRMContacts.CompanyName %><br /><%# oMSCRMContacts.Telephone1 %></p>
        </asp:Panel>

        <div class="toolbar">
            <input type="button" id="btnAddPrimary" runat="server" value="Requester" onclick="cmdAddContact(1);" />
            <input type="button" id="btnAddSecondary" runat="server" value="Second requester" onclick="cmdAddContact(2);" />
            <input type="button" id="btnAddToBoth" runat="server" value="Both" onclick="cmdAddContact(3);" />
            <input type="button" id="btnAddFaxTo" runat="server" value="Fax to" onclick="cmdAddRecipient('hdnFaxTo');" />
            <input type="button" id="btnAddTo" runat="server" value="To" onclick="cmdAddRecipient('hdnTo');" />
            <input type="button" id="btnAddCc" runat="server" value="Cc" onclick="cmdAddRecipient('hdnCc');" />
            <input type="button" id="btnAddBcc" runat="server" value="Bcc" onclick="cmdAddRecipient('hdnBcc');" />
            <input type="button" id="btnAddAsset" runat="server" value="Asset" onclick="cmdAddContact(1);" />
            <input type="button" id="btnAdd" runat="server" value="Add" />
            <input type="button" id="btnLinkToCompany" runat="server" value="Link to organisation" onclick="cmdLinkToCompany();" visible="false" />
            <input type="button" id="btnEdit" runat="server" value="Edit" onclick="cmdEdit();" />
            <input type="button" id="btnDelete" runat="server" value="Delete" onclick="cmdDelete();" />
            <input type="button" id="btnNewCall" runat="server" value="New call" onclick="cmdNewCall();" />
        </div>
    </form>
</body>
</html>
