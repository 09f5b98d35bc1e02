<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="main-panels.aspx.vb" Inherits="GalneVo.main_panels" %>
<!DOCTYPE html>
<html>
<head><title></title></head>
<body>
    <iframe src="calls.aspx" width="100%" height="360"></iframe>
    <iframe src="blank.aspx" width="100%" height="360"></iframe>
</body>
</html>
