<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="BaseClasses.vb" Inherits="BelroLor.colourpalette" %>
<%-- A colour picker for a queue's visual alert (?aid=alert number&cval=current colour, hex without #): a click on a
     colour puts it in the opener's alert colour box (txtAlert<aid>Colour) and closes. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Colour</title>
    <script type="text/javascript">
        var gAlertID = <%# intAlertID %>, gColour = "<%# HttpUtility.JavaScriptStringEncode(strAlertColour) %>";
        function cmdPick(strColour) {
            try {
                var o = window.opener && !window.opener.closed ? window.opener.document : null;
                var box = o ? (o.getElementById("txtAlert" + gAlertID + "Colour") || (o.forms[0] && o.forms[0]["txtAlert" + gAlertID + "Colour"])) : null;
                if (box) box.value = strColour;
            } catch (e) { }
            window.close();
        }
        function init() {
            var v = ["00", "33", "66", "99", "CC", "FF"], s = "<table>";
            for (var r = 0; r < 6; r++) for (var g = 0; g < 6; g++) {
                if (g == 0) s += "<tr>";
                for (var b = 0; b < 6; b++) {
                    var c = v[r] + v[g] + v[b];
                    s += "<td title=\"" + c + "\" style=\"width:12px;height:12px;cursor:pointer;background:#" + c + (c == gColour.toUpperCase() ? ";outline:2px solid #000" : "") + "\" onclick=\"cmdPick('" + c + "');\"></td>";
                }
                if (g == 5) s += "</tr>";
            }
            document.getElementById("divPalette").innerHTML = s + "</table>";
            document.getElementById("divCurrent").style.background = "#" + gColour;
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <div id="divCurrent" style="width:60px;height:20px;border:1px solid #000"></div>
        <div id="divPalette"></div>
    </form>
</body>
</html>
