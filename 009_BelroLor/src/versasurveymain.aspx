<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="versasurveymain.aspx.vb" Inherits="BelroLor.versasurveymain" %>
<%-- The survey site (VersaSurveyURL, module 10) in the content frame; ?dmode handed on. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Surveys</title>
    <script type="text/javascript">
        function init() {
            var f = document.Form1;
            if (f.hdnVersaSurveyURL.value != "") frames["frmSurvey"].location = f.hdnVersaSurveyURL.value + (f.dmode.value != "" ? "?dmode=" + encodeURIComponent(f.dmode.value) : "");
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnVersaSurveyURL" runat="server" />
        <input type="hidden" id="dmode" runat="server" />
        <table style="width: 100%"><tr><td id="cellIFRAME" runat="server"><iframe name="frmSurvey" class="mainframe" src="about:blank"></iframe></td></tr></table>
    </form>
</body>
</html>
