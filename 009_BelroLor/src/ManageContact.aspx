<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ManageContact.aspx.vb" Inherits="BelroLor.ManageContact" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# strPageTitle %></title>

    <script type="text/javascript">
        <asp:Literal ID="ltrLevelArray" runat="server" />

        // Save (1) or save and close (2): the page saves the contact, its addresses and organisation on any postback.
        function CmdSave(intMode) {
            var f = document.Form1;
            if (f.hdnReadonly.value == "1") return;
            if (f.txtFirstName.value == "" && f.txtLastName.value == "") {
                alert("Please enter a name.");
                return;
            }
            if (f.txtPassword.value != f.txtPassConfirm.value) {
                alert("The passwords do not match.");
                return;
            }
            if (intMode == 2) f.hdnClose.value = "1";
            f.submit();
        }

        // The business information (employee number, organisation levels, assistant, manager) in its dialog,
        // which writes it back into the hidden fields saved with the contact.
        function CmdBusinessInfo() {
            window.open("businessinfo.aspx", "businessinfo", "width=520,height=460");
        }

        function CmdClose() {
            var f = document.Form1;
            f.hdnClose.value = "1";
            if (f.hdnReadonly.value == "1" || f.hdnContactID.value == "") { window.close(); return; }
            f.submit();
        }

        function CmdOnTabChange(intRow, intTab) {
            document.Form1.hdnTabID.value = intTab;
            for (var i = 1; i <= 10; i++) {
                var l = document.getElementById("Layer1_" + i);
                if (l) l.style.display = (i == intTab) ? "" : "none";
            }
        }
        // The contact's documents: a new folder (0), a file uploaded into a folder (1, 0 = none) or opened (2).
        function CmdDocument(intTypeID, intID) {
            if (intTypeID == 2) { window.open("crm_GetDocument.aspx?documentid=" + intID, "_blank"); return; }
            window.open((intTypeID == 0 ? "crm_ManageFolder.aspx" : "crm_UploadDocument.aspx") + "?parentid=" + intID + "&ContactID=" + document.Form1.hdnContactID.value, "crmdocument", "width=520,height=360");
        }
        function top_tab_over(o, n) { o.className = "mditabover"; }
        function top_tab_out(o, n) { o.className = "mditaboff"; }

    </script>
</head>
<body onload="CmdOnTabChange(1, 1);">
    <form id="Form1" runat="server" enctype="multipart/form-data">
        <input type="hidden" id="hdnReadonly" runat="server" value="0" />
        <input type="hidden" id="hdnPWDChange" runat="server" />
        <input type="hidden" id="hdnContactMode" runat="server" />
        <input type="hidden" id="hdnClose" runat="server" />
        <input type="hidden" id="hdnOrganizationID" runat="server" />
        <input type="hidden" id="hdnContactID" runat="server" />
        <input type="hidden" id="hdnAddressID" runat="server" />
        <input type="hidden" id="hdnOrganization" runat="server" />
        <input type="hidden" id="hdnGroupOwnerIDList" runat="server" />
        <input type="hidden" id="hdnCategoryList" runat="server" />
        <input type="hidden" id="hdnDPhoto" runat="server" />
        <input type="hidden" id="hdnTabID" runat="server" />
        <input type="hidden" id="hdnEmployeeID" runat="server" />
        <input type="hidden" id="hdnOrgLevel1" runat="server" />
        <input type="hidden" id="hdnOrgLevel2" runat="server" />
        <input type="hidden" id="hdnOrgLevel3" runat="server" />
        <input type="hidden" id="hdnOrgLevel4" runat="server" />
        <input type="hidden" id="hdnAssistantName" runat="server" />
        <input type="hidden" id="hdnAssistantPhone" runat="server" />
        <input type="hidden" id="hdnManagerName" runat="server" />
        <input type="hidden" id="hdnManagerPhone" runat="server" />
        <input type="hidden" id="hdnBelroLorURL" runat="server" />
        <input type="hidden" id="hdnVSRSEnabled" runat="server" />

        <asp:PlaceHolder ID="plc1" runat="server" />
        <p class="headingText"><%# strPageTitle %></p>

        <table id="tblTopTabs" runat="server" cellpadding="0" cellspacing="0">
            <tr>
                <td id="tabs1_1" runat="server" class="mditabon" onclick="CmdOnTabChange(1,1);">Details</td>
                <td class="mditabspacer"></td>
                <td id="tabs1_2" runat="server" class="mditaboff" onclick="CmdOnTabChange(1,2);">Addresses <%# strAddressCount %></td>
                <td class="mditabspacer"></td>
                <td id="tabs1_3" runat="server" class="mditaboff" onclick="CmdOnTabChange(1,3);">Notes <%# strNotesCount %></td>
                <td class="mditabspacer"></td>
                <td id="tabs1_4" runat="server" class="mditaboff" onclick="CmdOnTabChange(1,4);">Correspondence <%# strCorrespondenceCount %></td>
                <td class="mditabspacer"></td>
                <td id="tabs1_5" runat="server" class="mditaboff" onclick="CmdOnTabChange(1,5);">Calls <%# strCaseCount %></td>
                <td class="mditabspacer"></td>
                <td id="tabs1_6" class="mditaboff" onclick="CmdOnTabChange(1,6);">Documents <%# strDocumentCount %></td>
            </tr>
        </table>

        <div id="ContentsLayer1" runat="server">
          <div id="Layer1_1">
            <table class="form-table">
                <tr><td><label for="txtSalutation">Salutation</label></td><td><input type="text" id="txtSalutation" runat="server" /></td>
                    <td><label for="selRating">Rating</label></td><td><select id="selRating" runat="server"></select></td></tr>
                <tr><td><label for="txtFirstName">First name</label></td><td><input type="text" id="txtFirstName" runat="server" /></td>
                    <td><label for="selContactType">Type</label></td><td><select id="selContactType" runat="server"></select></td></tr>
                <tr><td><label for="txtMiddleName">Middle name</label></td><td><input type="text" id="txtMiddleName" runat="server" /></td>
                    <td><label for="selClassification">Classification level</label></td><td><select id="selClassification" runat="server"></select></td></tr>
                <tr><td><label for="txtLastName">Last name</label></td><td><input type="text" id="txtLastName" runat="server" /></td>
                    <td><label for="selCategory1">Category</label></td><td><select id="selCategory1" runat="server"></select> <select id="selCategory2" runat="server"></select></td></tr>
                <tr><td><label for="txtKnownAs">Known as</label></td><td><input type="text" id="txtKnownAs" runat="server" /></td>
                    <td><label for="txtPostnominals">Post-nominals</label></td><td><input type="text" id="txtPostnominals" runat="server" /></td></tr>
                <tr><td><label for="txtJobTitle">Job title</label></td><td><input type="text" id="txtJobTitle" runat="server" /></td>
                    <td></td><td><input type="checkbox" id="chkTrackName" runat="server" /> Track name changes <input type="checkbox" id="chkTrackJob" runat="server" /> Track job changes</td></tr>
                <tr><td colspan="4" class="headingText">Business address <input type="checkbox" id="chkLinkOrganization" runat="server" /> Organisation's address
                    <input type="checkbox" id="chkBMailingAddress" runat="server" /> Mailing address <input type="checkbox" id="chkBPrivate" runat="server" /> Private
                    <input type="button" class="btn" value="Business information" onclick="CmdBusinessInfo();" />
                    <input type="button" class="btn" value="Further organisation" onclick="if (document.Form1.hdnContactID.value != '') window.open('ManageContactOrganization.aspx?ContactID=' + document.Form1.hdnContactID.value, 'contactorganization', 'width=760,height=600');" /></td></tr>
                <tr><td><label for="txtBStreet1">Street</label></td><td><input type="text" id="txtBStreet1" runat="server" /></td>
                    <td><label for="txtBPhone1">Telephone</label></td><td><input type="text" id="txtBPhone1" runat="server" /></td></tr>
                <tr><td></td><td><input type="text" id="txtBStreet2" runat="server" /></td><td></td><td><input type="text" id="txtBPhone2" runat="server" /></td></tr>
                <tr><td></td><td><input type="text" id="txtBStreet3" runat="server" /></td><td></td><td><input type="text" id="txtBPhone3" runat="server" /></td></tr>
                <tr><td><label for="txtBCity">City</label></td><td><input type="text" id="txtBCity" runat="server" /></td>
                    <td><label for="txtBFax1">Fax</label></td><td><input type="text" id="txtBFax1" runat="server" /> <input type="text" id="txtBFax2" runat="server" /><input type="text" id="txBFax1" runat="server" style="display:none" /></td></tr>
                <tr><td><label for="selBCountries">Country</label></td><td><select id="selBCountries" runat="server"></select></td>
                    <td><label for="txtBEmail1">E-mail</label></td><td><input type="text" id="txtBEmail1" runat="server" /></td></tr>
                <tr><td><label for="selBStates">State</label></td><td><select id="selBStates" runat="server"></select></td>
                    <td></td><td><input type="text" id="txtBEmail2" runat="server" /> <input type="text" id="txtBEmail3" runat="server" /></td></tr>
                <tr><td><label for="txtBPCode">Postcode</label></td><td><input type="text" id="txtBPCode" runat="server" /></td>
                    <td><label for="txtBWebURL">Web / FTP</label></td><td><input type="text" id="txtBWebURL" runat="server" /> <input type="text" id="txtBFTP" runat="server" /></td></tr>
                <tr><td colspan="4" class="headingText">Home address <input type="checkbox" id="chkHMailingAddress" runat="server" /> Mailing address <input type="checkbox" id="chkHPrivate" runat="server" /> Private</td></tr>
                <tr><td><label for="txtHStreet1">Street</label></td><td><input type="text" id="txtHStreet1" runat="server" /></td>
                    <td><label for="txtHPhone1">Telephone</label></td><td><input type="text" id="txtHPhone1" runat="server" /></td></tr>
                <tr><td></td><td><input type="text" id="txtHStreet2" runat="server" /></td><td></td><td><input type="text" id="txtHPhone2" runat="server" /></td></tr>
                <tr><td></td><td><input type="text" id="txtHStreet3" runat="server" /></td><td></td><td><input type="text" id="txtHPhone3" runat="server" /></td></tr>
                <tr><td><label for="txtHCity">City</label></td><td><input type="text" id="txtHCity" runat="server" /></td>
                    <td><label for="txtHFax1">Fax</label></td><td><input type="text" id="txtHFax1" runat="server" /> <input type="text" id="txtHFax2" runat="server" /></td></tr>
                <tr><td><label for="selHCountries">Country</label></td><td><select id="selHCountries" runat="server"></select></td>
                    <td><label for="txtHEmail1">E-mail</label></td><td><input type="text" id="txtHEmail1" runat="server" /></td></tr>
                <tr><td><label for="selHStates">State</label></td><td><select id="selHStates" runat="server"></select></td>
                    <td></td><td><input type="text" id="txtHEmail2" runat="server" /> <input type="text" id="txtHEmail3" runat="server" /></td></tr>
                <tr><td><label for="txtHPCode">Postcode</label></td><td><input type="text" id="txtHPCode" runat="server" /></td>
                    <td><label for="txtHWebURL">Web / FTP</label></td><td><input type="text" id="txtHWebURL" runat="server" /> <input type="text" id="txtHFTP" runat="server" /></td></tr>
                <tr><td colspan="4" class="headingText">Personal</td></tr>
                <tr><td><label for="selGender">Gender</label></td><td><asp:DropDownList ID="selGender" runat="server" /></td>
                    <td><label for="txtBirthday">Birthday</label></td><td><input type="text" id="txtBirthday" runat="server" /></td></tr>
                <tr><td><label for="selMaritalStatus">Marital status</label></td><td><asp:DropDownList ID="selMaritalStatus" runat="server" /><asp:DropDownList ID="selMartialStatus" runat="server" Visible="false" /></td>
                    <td><label for="txtAnniversary">Anniversary</label></td><td><input type="text" id="txtAnniversary" runat="server" /></td></tr>
                <tr><td><label for="txtSpousesName">Spouse's name</label></td><td colspan="3"><input type="text" id="txtSpousesName" runat="server" /></td></tr>
                <tr><td><label for="txtNotes">Notes</label></td><td colspan="3"><asp:TextBox ID="txtNotes" runat="server" TextMode="MultiLine" Rows="4" Columns="60" /></td></tr>
                <tr><td><label for="selPreferred">Preferred contact</label></td><td colspan="3"><select id="selPreferred" runat="server"></select></td></tr>
                <tr><td>E-mail</td><td colspan="3"><input type="radio" id="radAEmail" name="optEmail" runat="server" checked /> Allow <input type="radio" id="radNEmail" name="optEmail" runat="server" /> Do not</td></tr>
                <tr><td>Phone</td><td colspan="3"><input type="radio" id="radAPhone" name="optPhone" runat="server" checked /> Allow <input type="radio" id="radNPhone" name="optPhone" runat="server" /> Do not</td></tr>
                <tr><td>Fax</td><td colspan="3"><input type="radio" id="radAFax" name="optFax" runat="server" checked /> Allow <input type="radio" id="radNFax" name="optFax" runat="server" /> Do not</td></tr>
                <tr><td>Mail</td><td colspan="3"><input type="radio" id="radAMail" name="optMail" runat="server" checked /> Allow <input type="radio" id="radNMail" name="optMail" runat="server" /> Do not</td></tr>
                <tr><td><label for="txtDate">Scheduled maintenance</label></td><td><input type="text" id="txtDate" runat="server" /></td>
                    <td colspan="2"><asp:TextBox ID="txtInstructions" runat="server" TextMode="MultiLine" Rows="2" Columns="30" /></td></tr>
                <tr><td>Photo</td><td colspan="3"><img id="imgContactPhoto" runat="server" alt="" /> <input type="file" name="filePhoto" />
                    <input type="button" value="Remove photo" onclick="document.Form1.hdnDPhoto.value='1';CmdSave(1);" /></td></tr>
            </table>
          </div>
          <!-- The contact's further addresses and its notes, each listed (and opened) on its own page. -->
          <div id="Layer1_2" style="display:none"><iframe id="fraAddresses" src="moreaddresses.aspx?ParentTypeID=2&amp;ParentID=<%# hdnContactID.Value %>" style="width:100%;height:420px;border:0"></iframe></div>
          <div id="Layer1_3" style="display:none"><iframe id="fraNotes" src="Notes.aspx?ParentTypeID=2&amp;ParentID=<%# hdnContactID.Value %>" style="width:100%;height:420px;border:0"></iframe></div>
          <div id="Layer1_4" style="display:none"><iframe id="fraCorrespondence" src="Correspondences.aspx?ParentTypeID=2&amp;ContactID=<%# hdnContactID.Value %>" style="width:100%;height:420px;border:0"></iframe></div>
          <div id="Layer1_5" style="display:none"><iframe id="fraCalls" src="velverex_calls.aspx?contactidguid=<%# hdnContactID.Value %>" style="width:100%;height:420px;border:0"></iframe></div>
          <div id="Layer1_6" style="display:none">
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
            <p class="headingText">Portal</p>
            <table class="form-table">
                <tr><td><label for="txtUsername">Username</label></td><td><input type="text" id="txtUsername" runat="server" autocomplete="off" /></td>
                    <td><input type="checkbox" id="chkLogon" runat="server" /> Can sign in <input type="checkbox" id="chkManageProfile" runat="server" /> Manages own profile</td></tr>
                <tr><td><label for="txtPassword">Password</label></td><td><input type="password" id="txtPassword" runat="server" autocomplete="new-password" onchange="document.Form1.hdnPWDChange.value='1';" /></td>
                    <td><input type="password" id="txtPassConfirm" runat="server" autocomplete="new-password" /></td></tr>
                <tr><td><label for="lstTimezone">Time zone</label></td><td><select id="lstTimezone" runat="server"></select></td>
                    <td><select id="lstCulture" runat="server"></select></td></tr>
                <tr><td><label for="txtSupportEmail">Support e-mail</label></td><td><input type="text" id="txtSupportEmail" runat="server" /></td>
                    <td><input type="text" id="txtSupportSubject" runat="server" /></td></tr>
            </table>
            <p class="headingText">Social</p>
            <table class="form-table">
                <tr><td>LinkedIn</td><td><input type="text" id="txtLinkedIn" runat="server" /></td><td>Facebook</td><td><input type="text" id="txtFacebook" runat="server" /></td></tr>
                <tr><td>Google+</td><td><input type="text" id="txtGooglePlus" runat="server" /></td><td>Twitter</td><td><input type="text" id="txtTwitter" runat="server" /></td></tr>
                <tr><td>YouTube</td><td><input type="text" id="txtYouTube" runat="server" /></td><td>Reddit</td><td><input type="text" id="txtReddit" runat="server" /></td></tr>
                <tr><td>BizSugar</td><td><input type="text" id="txtBizSugar" runat="server" /></td><td>Quora</td><td><input type="text" id="txtQuora" runat="server" /></td></tr>
            </table>
            <input type="button" value="Save" onclick="CmdSave(1);" />
        </div>
    </form>
</body>
</html>
