<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="businessinfo.aspx.vb" Inherits="BelroLor.BusinessInfo" %>
<%-- A contact's business information, the dialog of ManageContact.aspx (CmdBusinessInfo): it shows the contact's
     employee number, organisation levels 1-4, assistant and manager from the contact page's hidden fields, and
     OK writes them back there; the contact page saves them with the contact. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# hshSystemLabels("SysLabel100") %> - Business Information</title>
    <script type="text/javascript">
        // this dialog's field: the contact page's hidden field
        var gFields = { txtEmployeeID: "hdnEmployeeID", txtOrgLevel1: "hdnOrgLevel1", txtOrgLevel2: "hdnOrgLevel2", txtOrgLevel3: "hdnOrgLevel3",
            txtOrgLevel4: "hdnOrgLevel4", txtAssistant: "hdnAssistantName", txtAssistantPhone: "hdnAssistantPhone",
            txtManager: "hdnManagerName", txtManagerPhone: "hdnManagerPhone" };
        function Opener() {
            try { if (window.opener && !window.opener.closed && window.opener.document.Form1) return window.opener.document.Form1; } catch (e) { }
            return null;
        }
        function init() {
            var o = Opener(), f = document.Form1;
            if (!o) return;
            for (var k in gFields) if (o[gFields[k]]) f[k].value = o[gFields[k]].value;
            if (o.hdnContactID) f.hdnContactID.value = o.hdnContactID.value;
            if (o.txtJobTitle) { f.hdnJobTitle.value = o.txtJobTitle.value; document.getElementById("spnJobTitle").innerText = o.txtJobTitle.value; }
            f.hdnOrganizationNum.value = "1";
        }
        function cmdOK() {
            var o = Opener(), f = document.Form1;
            if (o) for (var k in gFields) if (o[gFields[k]]) o[gFields[k]].value = f[k].value;
            f.hdnSave.value = "1";
            window.close();
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnSave" runat="server" />
        <input type="hidden" id="hdnContactID" runat="server" />
        <input type="hidden" id="hdnOrganizationNum" runat="server" />
        <input type="hidden" id="hdnJobTitle" runat="server" />
        <div class="panel">
            <p class="headingText">Business Information <span id="spnJobTitle"></span></p>
            <table class="table">
                <tr><td><label for="txtEmployeeID">Employee ID</label></td><td><input type="text" id="txtEmployeeID" runat="server" maxlength="255" /></td></tr>
                <tr><td><label for="txtOrgLevel1">Organisation level 1</label></td><td><input type="text" id="txtOrgLevel1" runat="server" /></td></tr>
                <tr><td><label for="txtOrgLevel2">Organisation level 2</label></td><td><input type="text" id="txtOrgLevel2" runat="server" /></td></tr>
                <tr><td><label for="txtOrgLevel3">Organisation level 3</label></td><td><input type="text" id="txtOrgLevel3" runat="server" /></td></tr>
                <tr><td><label for="txtOrgLevel4">Organisation level 4</label></td><td><input type="text" id="txtOrgLevel4" runat="server" /></td></tr>
                <tr><td><label for="txtAssistant">Assistant</label></td><td><input type="text" id="txtAssistant" runat="server" /></td></tr>
                <tr><td><label for="txtAssistantPhone">Assistant's telephone</label></td><td><input type="text" id="txtAssistantPhone" runat="server" /></td></tr>
                <tr><td><label for="txtManager">Manager</label></td><td><input type="text" id="txtManager" runat="server" /></td></tr>
                <tr><td><label for="txtManagerPhone">Manager's telephone</label></td><td><input type="text" id="txtManagerPhone" runat="server" /></td></tr>
            </table>
            <input type="button" id="btnOK" runat="server" class="btn btn-primary" value="OK" onclick="cmdOK();" />
            <input type="button" id="btnCancel" runat="server" class="btn" value="Cancel" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
