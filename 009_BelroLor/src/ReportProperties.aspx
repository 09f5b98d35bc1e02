<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ReportProperties.aspx.vb" Inherits="BelroLor.ReportProperties" %>
<%-- Properties of one versaReport (?ReportID): its name, who made and last changed it, and when. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Report properties</title>
</head>
<body>
    <form id="Form1" runat="server">
        <table class="form">
            <tr><td><asp:Image ID="imgIcon" runat="server" AlternateText="Report" /></td><td><asp:Label ID="lblFilename" runat="server" /></td></tr>
            <tr><td>Created by</td><td><asp:Label ID="lblCreatedBy" runat="server" /></td></tr>
            <tr><td>Modified by</td><td><asp:Label ID="lblModifiedBy" runat="server" /></td></tr>
            <tr><td>Created</td><td><asp:Label ID="lblDateEntered" runat="server" /></td></tr>
            <tr><td>Modified</td><td><asp:Label ID="lblLastUpdated" runat="server" /></td></tr>
        </table>
        <input type="button" id="btnClose" runat="server" value="Close" onclick="window.close();" />
    </form>
</body>
</html>
