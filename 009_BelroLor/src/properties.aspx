<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="properties.aspx.vb" Inherits="BelroLor.Properties" %>
<%-- A record's properties (?recordid&recordtypeid=1|2|4|8[&parenttypeid], 2 = a task of parenttypeid's record): icon,
     number, who logged and last changed it and when, closed; its logged date can be changed and saved (and a call's
     task's "notify when logged"), which posts the form and reloads the page. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Properties</title>
    <script type="text/javascript">
        function cmdSave() { document.Form1.submit(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <input type="hidden" id="hdnParentTypeID" runat="server" />
        <asp:Literal ID="ltNumTabs" runat="server" />
        <table id="tblProperties">
            <tr><td><asp:Image ID="imgIcon" runat="server" /></td><td><asp:Label ID="lblFileName" runat="server" /></td></tr>
            <tr><td>Logged by</td><td><asp:Label ID="lblCreatedBy" runat="server" /></td></tr>
            <tr><td>Modified by</td><td><asp:Label ID="lblModifiedBy" runat="server" /></td></tr>
            <tr><td>Logged</td><td><asp:Label ID="lblDateEntered" runat="server" /></td></tr>
            <tr><td>Modified</td><td><asp:Label ID="lblLastUpdated" runat="server" /></td></tr>
            <tr><td>Closed</td><td><asp:Label ID="lblClosed" runat="server" /></td></tr>
            <tr><td>Logged date</td><td><asp:TextBox ID="txtLoggedDate" runat="server" /></td></tr>
            <tr><td></td><td><asp:CheckBox ID="cboxTaskNotification" runat="server" Text="Notify when logged" /></td></tr>
        </table>
        <input type="button" id="btnSave" value="Save" onclick="cmdSave();" />
        <input type="button" id="btnClose" runat="server" value="Close" onclick="window.close();" />
    </form>
</body>
</html>
