<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CalendarSummary.aspx.vb" Inherits="BelroLor.CalendarSummary" %>
<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls" Assembly="BelroLor" %>
<%-- A calendar entry's summary (?recordid&recordtypeid, opened from My Calendar): the record's printable view
     (call, task, problem or change request) in ifmSummary. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><asp:Literal ID="ltrPageTitle" runat="server" /></title>
</head>
<body>
    <form id="form1" runat="server">
        <bl:HtmlIframe runat="server" id="ifmSummary" style="width:100%; height:560px; border:0" />
        <input type="button" value="Close" onclick="window.close();" />
    </form>
</body>
</html>
