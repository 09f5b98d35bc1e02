<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="kbblank.aspx.vb" Inherits="VersaKB.kbblank" %>
<!DOCTYPE html>
<html>
<head>
    <title>Not authorised</title>
    <link rel="stylesheet" type="text/css" href="kb.css" />
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <p>You are not authorised to view this article.</p>
        <p><a href="search.aspx">Search the knowledge base</a></p>
    </form>
</body>
</html>
