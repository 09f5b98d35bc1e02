<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="mainlite.aspx.vb" Inherits="BelroLor.mainlite" %>
<%@ Register TagPrefix="uc" TagName="Header" Src="belroLorLiteHeader.ascx" %>
<%@ Register TagPrefix="uc" TagName="Records" Src="belroLorLiteRecords.ascx" %>
<%@ Register TagPrefix="uc" TagName="Filter" Src="belroLorLiteRecordsFilter.ascx" %>
<%@ Register TagPrefix="uc" TagName="Footer" Src="belroLorLiteFooter.ascx" %>
<%-- The lite user interface's frame, behind the application's licence check (as main.aspx): the header, the
     user's calls with their filters, the footer; a user who must change the password is sent to do so. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor</title>
    <script type="text/javascript">
        function init() { if (document.form1.hdnChgPwd.value == "1") window.location = "ChangePassword.aspx"; }
    </script>
</head>
<body onload="init();">
    <form id="form1" runat="server">
        <input type="hidden" id="hdnChgPwd" runat="server" />
        <uc:Header ID="belroLorLiteHeader1" runat="server" />
        <table style="width:100%"><tr>
            <td style="vertical-align:top"><uc:Records ID="belroLorLiteRecords1" runat="server" /></td>
            <td style="vertical-align:top;width:240px"><uc:Filter ID="belroLorLiteRecordsFilter1" runat="server" /></td>
        </tr></table>
        <uc:Footer ID="belroLorLiteFooter1" runat="server" />
    </form>
</body>
</html>
