<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CRM_Search_Panels.aspx.vb" Inherits="BelroLor.CRM_Search_Panels" %>

<!DOCTYPE html>
<html lang="en">
<head>
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Contacts</title>
</head>
<%-- The contact lookup's two panels on their own: the results (CRM_Search_Panel1.aspx, frame frmResults) over the
     chosen contact (CRM_Search_Panel2.aspx, frame frmDetails), as CRM_Search.aspx holds them. --%>
<body style="margin:0">
    <iframe name="frmResults" id="frmResults" src="CRM_Search_Panel1.aspx?mode=<%= Server.UrlEncode(Request.QueryString("mode")) %>&amp;rec=<%= Server.UrlEncode(Request.QueryString("rec")) %>" style="width:100%;height:260px;border:0"></iframe>
    <iframe name="frmDetails" id="frmDetails" src="about:blank" style="width:100%;height:220px;border:0"></iframe>
</body>
</html>
