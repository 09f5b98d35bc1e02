<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ModalForm.aspx.vb" Inherits="BelroLor.ModalForm" %>
<%-- A form to fill in, in a pop-up (?FormURL, ?PageTitle, ?Width, ?Height): the form's page in a frame. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <title><%# Server.HtmlEncode(strPageTitle) %></title>
</head>
<body style="margin: 0">
    <form id="Form1" runat="server">
        <iframe src="<%# Server.HtmlEncode(strFormURL) %>" style="border: 0; width: <%# Server.HtmlEncode(strWindowWidth) %>; height: <%# Server.HtmlEncode(strWindowHeight) %>"></iframe>
    </form>
</body>
</html>
