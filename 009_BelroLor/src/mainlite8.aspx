<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="mainlite8.aspx.vb" Inherits="BelroLor.mainlite8" %>
<%@ Register TagPrefix="uc" TagName="liteheader" Src="liteheader.ascx" %>
<%@ Register TagPrefix="uc" TagName="home" Src="home.ascx" %>
<%@ Register TagPrefix="uc" TagName="callslite" Src="callslite.ascx" %>
<%-- The lite user interface's page (?pagemode=1 home tiles, 2 the calls list). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# oGlobalSettings.SysLabels("SysLabel21") %></title>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="pagemode" runat="server" />
        <uc:liteheader ID="Header1" runat="server" />
        <uc:home ID="Home1" runat="server" />
        <uc:callslite ID="Calls1" runat="server" />
    </form>
</body>
</html>
