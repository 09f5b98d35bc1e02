<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="alphafilter.aspx.vb" Inherits="BelroLor.alphafilter" %>
<%-- The letter bar of the list pages (A-Z and All), in a frame of its page: a letter calls the page's
     cmdAlpha(1..26, 27 = all), which lists the entries starting with it. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor</title>
    <script type="text/javascript">
        function cmdAlpha(n) {
            var a = document.getElementsByTagName("a");
            for (var i = 0; i < a.length; i++) a[i].style.fontWeight = (i == n - 1) ? "bold" : "normal";
            if (parent && parent != window && parent.cmdAlpha) parent.cmdAlpha(n);
        }
        function init() {
            var s = "";
            for (var i = 1; i <= 26; i++) s += "<a href=\"javascript:cmdAlpha(" + i + ");\">" + String.fromCharCode(64 + i) + "</a> ";
            document.getElementById("divAlpha").innerHTML = s + "<a href=\"javascript:cmdAlpha(27);\">All</a>";
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server"><div id="divAlpha"></div></form>
</body>
</html>
