<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="blank.aspx.vb" Inherits="GalneVo.blank" %>
<!DOCTYPE html>
<html>
<head><title></title></head>
<body><form id="form1" runat="server"></form></body>
</html>
