<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CRMModal.aspx.vb" Inherits="BelroLor.CRMModal" %>

<!DOCTYPE html>
<html lang="en">
<head>
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# strPageTitle %></title>
    <%-- A CRM form (FormURL, an address of this site or a web address) shown in a window of its own with the
         given title and size; a form inside that closes its window (close.htm) closes this one. --%>
    <script type="text/javascript">
        function cmdFrameLoaded(objFrame) {
            try {
                if (/close\.htm$/i.test(objFrame.contentWindow.location.pathname)) window.close();
            } catch (e) { }
        }
    </script>
</head>
<body style="margin:0">
    <form id="Form1" runat="server">
        <iframe id="frmModal" name="frmModal" src="<%# strFormURL %>" onload="cmdFrameLoaded(this);" style="width:<%# strWindowWidth %>;height:<%# strWindowHeight %>;min-height:400px;border:0"></iframe>
    </form>
</body>
</html>
