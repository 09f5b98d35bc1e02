<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ManageOrganization.aspx.vb" Inherits="BelroLor.ManageOrganization" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# strPageTitle %></title>

    <script type="text/javascript">

        // Save (1) or save and close (2): the page saves every tab on any postback.
        function CmdSave(intMode) {
            var f = document.Form1;
            if (f.hdnReadonly.value == "1") return;
            if (f.txtOrganization.value == "") {
                alert("Please enter a name.");
                return;
            }
            if (intMode == 2) f.hdnClose.value = "1";
            f.submit();
        }

        // Leaves the record: unlocks it through a postback without saving when read-only.
        function CmdClose() {
            var f = document.Form1;
            f.hdnClose.value = "1";
            if (f.hdnReadonly.value == "1" || f.hdnOrganizationID.value == "") { window.close(); return; }
            f.submit();
        }

        function CmdOnTabChange(intRow, intTab) {
            document.Form1.hdnTabID.value = intTab;
            for (var i = 1; i <= 8; i++) {
                var l = document.getElementById("Layer1_" + i);
                if (l) l.style.display = (i == intTab) ? "" : "none";
            }
        }
        // The organisation's documents: a new folder (0), a file uploaded into a folder (1, 0 = none) or opened (2).
        function CmdDocument(intTypeID, intID) {
            if (intTypeID == 2) { window.open("crm_GetDocument.aspx?documentid=" + intID, "_blank"); return; }
            window.open((intTypeID == 0 ? "crm_ManageFolder.aspx" : "crm_UploadDocument.aspx") + "?parentid=" + intID + "&OrganizationID=" + document.Form1.hdnOrganizationID.value, "crmdocument", "width=520,height=360");
        }
        function top_tab_over(o, n) { o.className = "mditabover"; }
        function top_tab_out(o, n) { o.className = "mditaboff"; }

    </script>
</head>
<body>
    <form id="Form1" runat="server" enctype="multipart/form-data">
        <input type="hidden" id="hdnReadonly" runat="server" value="0" />
        <input type="hidden" id="hdnUpdate" runat="server" />
        <input type="hidden" id="hdnClose" runat="server" />
        <input type="hidden" id="hdnOrganizationID" runat="server" />
        <input type="hidden" id="hdnContactID" runat="server" />
        <input type="hidden" id="hdnTabID" runat="server" />
        <input type="hidden" id="hdnGroupOwnerIDList" runat="server" />
        <input type="hidden" id="hdnCategoryList" runat="server" />
        <input type="hidden" id="hdnUserID" runat="server" />
        <input type="hidden" id="hdnContactImport" runat="server" />
        <input type="hidden" id="hdnDLogo" runat="server" />
        <input type="hidden" id="hdnFirstName" runat="server" />
        <input type="hidden" id="hdnLastName" runat="server" />
        <input type="hidden" id="hdnAccountManagerID" runat="server" />
        <input type="hidden" id="hdnCreateOPA" runat="server" />
        <script type="text/javascript"><asp:Literal ID="ltrLevelArray" runat="server" /></script>

        <asp:PlaceHolder ID="plc1" runat="server" />
        <p class="headingText"><%# strPageTitle %></p>

        <table id="tblTopTabs" runat="server" cellpadding="0" cellspacing="0">
            <tr>
                <td id="tabs1_1" runat="server" class="mditabon" onclick="CmdOnTabChange(1,1);">Details</td>
                <td class="mditabspacer"></td>
                <td id="tabs1_2" runat="server" class="mditaboff" onclick="CmdOnTabChange(1,2);">Contacts <%# strContactCount %></td>
                <td class="mditabspacer"></td>
                <td id="tabs1_3" runat="server" class="mditaboff" onclick="CmdOnTabChange(1,3);">Addresses <%# strAddressCount %></td>
                <td class="mditabspacer"></td>
                <td id="tabs1_4" runat="server" class="mditaboff" onclick="CmdOnTabChange(1,4);">Notes <%# strNotesCount %></td>
                <td class="mditabspacer"></td>
                <td id="tabs1_5" class="mditaboff" onclick="CmdOnTabChange(1,5);">Documents <%# strDocumentCount %></td>
            </tr>
        </table>

        <div id="ContentsLayer1" runat="server">
          <div id="Layer1_1">
            <table class="form-table">
                <tr><td><label for="txtOrganization">Name</label></td><td><input type="text" id="txtOrganization" runat="server" maxlength="100" /></td>
                    <td><label for="selRating">Rating</label></td><td><select id="selRating" runat="server"></select></td></tr>
                <tr><td><label for="txtOrganization1">Name 2</label></td><td><input type="text" id="txtOrganization1" runat="server" maxlength="100" /></td>
                    <td><label for="selClassification">Classification level</label></td><td><select id="selClassification" runat="server"></select></td></tr>
                <tr><td><label for="txtContactName">Primary contact</label></td><td><input type="hidden" id="hdnContactName" runat="server" /><input type="text" id="txtContactName" onchange="document.Form1.hdnContactName.value = this.value;" /></td>
                    <td><label for="selCategory1">Category</label></td><td><select id="selCategory1" runat="server"></select> <select id="selCategory2" runat="server"></select></td></tr>
                <tr><td><label for="txtAccountManager">Account manager</label></td><td><input type="text" id="txtAccountManager" runat="server" /></td>
                    <td>Owner group</td><td><%# strGroupOwner %> <input type="button" value="..." onclick="window.open('crm_security_groups.aspx?updateField=hdnGroupOwnerIDList&amp;ParentTypeID=1&amp;ParentID=' + document.Form1.hdnOrganizationID.value + '&amp;OwnerList=' + document.Form1.hdnGroupOwnerIDList.value, 'securitygroups', 'width=520,height=420');" /></td></tr>
                <tr><td><label for="selLeadSource">Lead source</label></td><td><select id="selLeadSource" runat="server"></select></td>
                    <td><label for="selIndustry">Industry</label></td><td><select id="selIndustry" runat="server"></select></td></tr>
                <tr><td><label for="selOrganizationType">Type</label></td><td><select id="selOrganizationType" runat="server"></select></td>
                    <td></td><td><input type="checkbox" id="chkMailingAddress" runat="server" /> Mailing address
                        <input type="checkbox" id="chkPrivate" runat="server" /> Private</td></tr>
                <tr><td><label for="txtStreet1">Street</label></td><td><input type="text" id="txtStreet1" runat="server" /></td>
                    <td><label for="txtPhone1">Telephone</label></td><td><input type="text" id="txtPhone1" runat="server" /></td></tr>
                <tr><td></td><td><input type="text" id="txtStreet2" runat="server" /></td>
                    <td></td><td><input type="text" id="txtPhone2" runat="server" /></td></tr>
                <tr><td></td><td><input type="text" id="txtStreet3" runat="server" /></td>
                    <td></td><td><input type="text" id="txtPhone3" runat="server" /></td></tr>
                <tr><td><label for="txtCity">City</label></td><td><input type="text" id="txtCity" runat="server" /></td>
                    <td><label for="txtFax1">Fax</label></td><td><input type="text" id="txtFax1" runat="server" /></td></tr>
                <tr><td><label for="selCountries">Country</label></td><td><select id="selCountries" runat="server"></select> <input type="text" id="txtCountry" runat="server" style="display:none" /></td>
                    <td></td><td><input type="text" id="txtFax2" runat="server" /></td></tr>
                <tr><td><label for="selStates">State</label></td><td><select id="selStates" runat="server"></select> <input type="text" id="txtState" runat="server" style="display:none" /></td>
                    <td><label for="txtEmail1">E-mail</label></td><td><input type="text" id="txtEmail1" runat="server" /></td></tr>
                <tr><td><label for="txtPCode">Postcode</label></td><td><input type="text" id="txtPCode" runat="server" /></td>
                    <td></td><td><input type="text" id="txtEmail2" runat="server" /></td></tr>
                <tr><td><label for="txtWebURL">Web site</label></td><td><input type="text" id="txtWebURL" runat="server" /></td>
                    <td><label for="txtFTP">FTP site</label></td><td><input type="text" id="txtFTP" runat="server" /></td></tr>
                <tr><td><label for="txtNotes">Description</label></td><td colspan="3"><asp:TextBox ID="txtNotes" runat="server" TextMode="MultiLine" Rows="4" Columns="60" /></td></tr>
                <tr><td><label for="selPreferred">Preferred contact</label></td><td colspan="3"><select id="selPreferred" runat="server"></select></td></tr>
                <tr><td>E-mail</td><td colspan="3"><input type="radio" id="radAEmail" name="optEmail" runat="server" checked /> Allow <input type="radio" id="radNEmail" name="optEmail" runat="server" /> Do not</td></tr>
                <tr><td>Phone</td><td colspan="3"><input type="radio" id="radAPhone" name="optPhone" runat="server" checked /> Allow <input type="radio" id="radNPhone" name="optPhone" runat="server" /> Do not</td></tr>
                <tr><td>Fax</td><td colspan="3"><input type="radio" id="radAFax" name="optFax" runat="server" checked /> Allow <input type="radio" id="radNFax" name="optFax" runat="server" /> Do not</td></tr>
                <tr><td>Mail</td><td colspan="3"><input type="radio" id="radAMail" name="optMail" runat="server" checked /> Allow <input type="radio" id="radNMail" name="optMail" runat="server" /> Do not</td></tr>
                <tr><td><label for="txtDate">Scheduled maintenance</label></td><td><input type="text" id="txtDate" runat="server" /></td>
                    <td colspan="2"><asp:TextBox ID="txtInstructions" runat="server" TextMode="MultiLine" Rows="2" Columns="30" /></td></tr>
                <tr><td>Logo</td><td colspan="3"><img id="imgLogo" runat="server" alt="" /> <input type="file" name="fileLogo" />
                    <input type="button" value="Remove logo" onclick="document.Form1.hdnDLogo.value='1';CmdSave(1);" /></td></tr>
            </table>
          </div>
          <!-- The organisation's contacts, further addresses, notes and documents. -->
          <div id="Layer1_2" style="display:none"><iframe id="fraContacts" src="ContactList.aspx?OrganizationID=<%# hdnOrganizationID.Value %>" style="width:100%;height:420px;border:0"></iframe></div>
          <div id="Layer1_3" style="display:none"><iframe id="fraAddresses" src="moreaddresses.aspx?ParentTypeID=1&amp;ParentID=<%# hdnOrganizationID.Value %>" style="width:100%;height:420px;border:0"></iframe></div>
          <div id="Layer1_4" style="display:none"><iframe id="fraNotes" src="Notes.aspx?ParentTypeID=1&amp;ParentID=<%# hdnOrganizationID.Value %>" style="width:100%;height:420px;border:0"></iframe></div>
          <div id="Layer1_5" style="display:none">
            <input type="button" value="New folder" onclick="CmdDocument(0, 0);" /> <input type="button" value="Upload" onclick="CmdDocument(1, 0);" />
            <asp:GridView ID="gvDocuments" runat="server" AutoGenerateColumns="false" GridLines="None">
                <Columns>
                    <asp:BoundField DataField="Folder" HeaderText="Folder" />
                    <asp:BoundField DataField="Title" HeaderText="Title" />
                    <asp:BoundField DataField="Filename" HeaderText="File" />
                    <asp:TemplateField><ItemTemplate><input type="button" value="<%# If(CInt(Eval("TypeID")) = 1, "Upload", "Open") %>" onclick="CmdDocument(<%# Eval("TypeID") %>, <%# Eval("DocumentID") %>);" /></ItemTemplate></asp:TemplateField>
                </Columns>
            </asp:GridView>
          </div>
        </div>
        <div id="ContentsLayer2" runat="server">
            <p class="headingText">Account</p>
            <table class="form-table">
                <tr><td><label for="selTaxCode">Tax code</label></td><td><select id="selTaxCode" runat="server"></select></td>
                    <td><label for="txtBusinessNo">Business number</label></td><td><input type="text" id="txtBusinessNo" runat="server" /></td></tr>
                <tr><td><label for="selCreditTerms">Credit terms</label></td><td><select id="selCreditTerms" runat="server"></select></td>
                    <td><label for="selDiscount">Discount</label></td><td><select id="selDiscount" runat="server"></select></td></tr>
                <tr><td><label for="txtCreditLimit">Credit limit</label></td><td><input type="text" id="txtCreditLimit" runat="server" value="0" /></td>
                    <td><label for="selAccountStatus">Status</label></td><td><select id="selAccountStatus" runat="server"></select></td></tr>
            </table>
            <input type="button" id="btnApply" runat="server" value="Save" onclick="CmdSave(1);" />
            <input type="button" id="btnReadXML" runat="server" value="Read XML" style="display:none" />
            <input type="button" id="btnOPA" runat="server" value="OPA" style="display:none" />
            <asp:Label ID="lblOPANotes" runat="server" />
        </div>
    </form>
</body>
</html>
