<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crm_UploadDocument.aspx.vb" Inherits="BelroLor.crm_UploadDocument" %>
<%-- A document of a contact's or organisation's CRM library (?parentid=folder &contactid|organizationid; ?documentid=N
     edits one, a new file replacing the stored one). Saving closes the pop-up (hdnClose = 1) and refreshes the opener. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Document</title>
    <script type="text/javascript">
        function cmdSave() {
            var f = document.Form1;
            if (f.txtTitle.value == "") { alert("Please enter a title."); return; }
            if (f.hdnDocumentID.value == "" && f.txtFilename.value == "") { alert("Choose a file."); return; }
            f.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server" enctype="multipart/form-data">
        <input type="hidden" id="hdnClose" runat="server" />
        <input type="hidden" id="hdnDocumentID" runat="server" />
        <input type="hidden" id="hdnparentid" runat="server" />
        <input type="hidden" id="hdnContactID" runat="server" />
        <input type="hidden" id="hdnOrganizationID" runat="server" />
        <table>
            <tr><td>Title</td><td><input type="text" id="txtTitle" runat="server" size="50" maxlength="255" /></td></tr>
            <tr><td>Version</td><td><input type="text" id="txtVersion" runat="server" /></td></tr>
            <tr><td>Release</td><td><select id="selRelease" runat="server"></select></td></tr>
            <tr><td>Category</td><td><select id="selCategory" runat="server"></select></td></tr>
            <tr><td>File</td><td><input type="file" id="txtFilename" runat="server" /></td></tr>
            <tr><td></td><td><input type="checkbox" id="chkPublish" runat="server" /> Published
                <input type="checkbox" id="chkIsPrivate" runat="server" /> Private
                <input type="checkbox" id="chkArchive" runat="server" /> Archived</td></tr>
            <tr id="trCreatedByName" runat="server" visible="false"><td>Created by</td><td><asp:Label ID="lblCreatedBy" runat="server" /></td></tr>
            <tr id="trCreatedByDate" runat="server" visible="false"><td>Created</td><td><asp:Label ID="lblCreatedDate" runat="server" /></td></tr>
            <tr id="trUpdatedByName" runat="server" visible="false"><td>Updated by</td><td><asp:Label ID="lblUpdatedBy" runat="server" /></td></tr>
            <tr id="trUpdatedByDate" runat="server" visible="false"><td>Updated</td><td><asp:Label ID="lblUpdatedDate" runat="server" /></td></tr>
        </table>
        <input type="button" value="Save" onclick="cmdSave();" />
        <input type="button" value="Cancel" onclick="window.close();" />
    </form>
    <script type="text/javascript">
        if (document.Form1.hdnClose.value == "1") {
            if (window.opener && !window.opener.closed) window.opener.location.reload();
            window.close();
        }
    </script>
</body>
</html>
