<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="versaContax_Search_Panels.aspx.vb" Inherits="BelroLor.versaContax_Search_Panels" %>

<!DOCTYPE html>
<html lang="en">
<head>
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Contacts</title>
</head>
<%-- The lookup's two panels: the results (versaContax_Search_Panel1.aspx, which the search form posts to by the
     frame's name frmResults) over the chosen contact (versaContax_Search_Panel2.aspx, frame frmDetails). --%>
<body style="margin:0">
    <iframe name="frmResults" id="frmResults" src="versaContax_Search_Panel1.aspx?mode=<%= Server.UrlEncode(Request.QueryString("mode")) %>&amp;rec=<%= Server.UrlEncode(Request.QueryString("rec")) %>" style="width:100%;height:260px;border:0"></iframe>
    <iframe name="frmDetails" id="frmDetails" src="about:blank" style="width:100%;height:220px;border:0"></iframe>
</body>
</html>
