<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="main_panels.aspx.vb" Inherits="BelroLor.main_panels" %>
<%-- My Home's panels: the user's links and reports (user_custom_page.aspx) in leftFrame, the user's summary
     (QuickSummary.aspx) in rightFrame1; a link or report aimed at leftFrame, rightFrame1, rightFrame2 or
     rightFrameReading opens in that panel. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>My Home</title>
    <script type="text/javascript">
        function cmdOpenWinFrame(strURL, strTarget) { document.getElementById(strTarget).src = strURL; }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <iframe id="Custom_Button_Bar" name="Custom_Button_Bar" src="Custom_Button_Bar.aspx" style="width:100%;height:48px;border:0"></iframe>
        <table style="width:100%;height:90vh"><tr>
            <td style="width:30%;vertical-align:top"><iframe id="leftFrame" name="leftFrame" src="user_custom_page.aspx" style="width:100%;height:100%;border:0"></iframe></td>
            <td style="vertical-align:top">
                <iframe id="rightFrame1" name="rightFrame1" src="QuickSummary.aspx" style="width:100%;height:45%;border:0"></iframe>
                <iframe id="rightFrame2" name="rightFrame2" src="about:blank" style="width:100%;height:25%;border:0"></iframe>
                <iframe id="rightFrameReading" name="rightFrameReading" src="about:blank" style="width:100%;height:25%;border:0"></iframe>
            </td>
        </tr></table>
    </form>
</body>
</html>
