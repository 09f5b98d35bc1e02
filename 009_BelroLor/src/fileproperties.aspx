<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="fileproperties.aspx.vb" Inherits="BelroLor.FileProperties" %>
<%-- Properties pop-up of one CRM record (?OrganizationID|ContactID[&AddressNum|&OrgNum]|CorrespondenceID|NoteID|FunctionID|
     VenueID|ContractID|DocumentID): icon, name, who created and changed it and when. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Properties</title>
</head>
<body>
    <form id="Form1" runat="server">
        <table id="tblProperties" runat="server">
            <tr><td><asp:Image ID="imgIcon" runat="server" /></td><td><asp:Label ID="lblFilename" runat="server" /></td></tr>
            <tr><td>Created by</td><td><asp:Label ID="lblCreatedBy" runat="server" /></td></tr>
            <tr><td>Modified by</td><td><asp:Label ID="lblModifiedBy" runat="server" /></td></tr>
            <tr><td>Created</td><td><asp:Label ID="lblDateEntered" runat="server" /></td></tr>
            <tr><td>Modified</td><td><asp:Label ID="lblLastUpdated" runat="server" /></td></tr>
        </table>
        <input type="button" id="btnClose" runat="server" value="Close" onclick="window.close();" />
    </form>
</body>
</html>
