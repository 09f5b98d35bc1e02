<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="search.aspx.vb" Inherits="VersaKB.search" %>
<%@ Register TagPrefix="kb" TagName="KnowledgeBaseControl" Src="~/KnowledgeBaseControl.ascx" %>
<!DOCTYPE html>
<html>
<head>
    <title>Search</title>
    <link rel="stylesheet" type="text/css" href="kb.css" />
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <h1><%= Server.HtmlEncode(KBTitle) %></h1>
        <h2>Search the knowledge base</h2>
        <kb:KnowledgeBaseControl ID="kb1" runat="server" />
    </form>
</body>
</html>
