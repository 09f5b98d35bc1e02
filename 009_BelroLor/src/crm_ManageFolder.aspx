<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crm_ManageFolder.aspx.vb" Inherits="BelroLor.crm_ManageFolder" %>
<%-- A folder of a contact's or organisation's CRM documents: ?parentid=N (&documentid=N renames it) &contactid|organizationid;
     OK posts the name, then the page closes itself (hdnClose = 1) and refreshes the document list that opened it. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Folder</title>
    <script type="text/javascript">
        function cmdOK() {
            var f = document.Form1;
            if (f.txtFolderName.value.replace(/\s/g, "") == "") { alert("Enter a folder name."); return; }
            f.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnClose" runat="server" />
        <input type="hidden" id="hdnDocumentID" runat="server" />
        <input type="hidden" id="hdnParentID" runat="server" />
        <input type="hidden" id="hdnContactID" runat="server" />
        <input type="hidden" id="hdnOrganizationID" runat="server" />
        <p>Folder name: <asp:TextBox ID="txtFolderName" runat="server" MaxLength="255" /></p>
        <input type="button" id="btnUpdate" runat="server" value="OK" onclick="cmdOK();" />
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
