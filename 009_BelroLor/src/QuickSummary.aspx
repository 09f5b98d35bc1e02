<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="QuickSummary.aspx.vb" Inherits="BelroLor.QuickSummary" %>
<%@ Register TagPrefix="uc" TagName="buttontile" Src="buttontile.ascx" %>
<%-- The signed-in user's summary: the counts of the user's calls by kind (new, current, due today, overdue, pending,
     stalled, e-mail updates). --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Summary</title>
</head>
<body>
    <form id="form1" runat="server">
        <h3><%# Server.HtmlEncode(oUserDetails.UserFirstName & " " & oUserDetails.UserLastName) %>: my <%# oGlobalSettings.SysLabels("SysLabel21") %></h3>
        <uc:buttontile ID="tileNew" runat="server" ButtonText="New" ButtonSize="small" CounterQuery="MYNEWCALLS" />
        <uc:buttontile ID="tileCurrent" runat="server" ButtonText="Current" ButtonSize="small" CounterQuery="MYCURRENTCALLS" />
        <uc:buttontile ID="tileDueToday" runat="server" ButtonText="Due today" ButtonSize="small" CounterQuery="MYDUETODAYCALLS" />
        <uc:buttontile ID="tileOverdue" runat="server" ButtonText="Overdue" ButtonSize="small" CounterQuery="MYOVERDUECALLS" />
        <uc:buttontile ID="tilePending" runat="server" ButtonText="Pending" ButtonSize="small" CounterQuery="MYPENDINGCALLS" />
        <uc:buttontile ID="tileStalled" runat="server" ButtonText="Stalled" ButtonSize="small" CounterQuery="MYSTALLEDCALLS" />
        <uc:buttontile ID="tileEmail" runat="server" ButtonText="E-mail updates" ButtonSize="small" CounterQuery="MYEMAILUPDATES" />
    </form>
</body>
</html>
