<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="system_module.aspx.vb" Inherits="GalneVo.system_module" %>
<!DOCTYPE html>
<html>
<head><title></title></head>
<body><form id="Form1" method="post" runat="server"></form></body>
</html>
