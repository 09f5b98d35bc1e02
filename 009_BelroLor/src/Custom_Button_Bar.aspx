<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Custom_Button_Bar.aspx.vb" Inherits="BelroLor.Custom_Button_Bar" %>
<%-- The custom button bar: up to seven buttons from the CustomButtonBarXML setting (else CustomButtonBar.xml beside
     the page), each its text, picture and command (or window.open of its URL); starts collapsed when
     ShowCustomButtonBar is off, Show/Hide toggles it. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Buttons</title>
    <script type="text/javascript">
        function cmdToggle() { var d = document.getElementById("divButtons"); d.style.display = d.style.display == "none" ? "" : "none"; }
    </script>
</head>
<body id="pgBody" runat="server">
    <form id="Form1" runat="server">
        <a href="javascript:cmdToggle();">Show/Hide</a>
        <div id="divButtons" class="toolbar">
            <span class="custombutton" onclick="<asp:Literal ID="ltCBCommand1" runat="server" />"><asp:Image ID="imgCB1" runat="server" /> <asp:Literal ID="ltCB1" runat="server" /></span>
            <span class="custombutton" onclick="<asp:Literal ID="ltCBCommand2" runat="server" />"><asp:Image ID="imgCB2" runat="server" /> <asp:Literal ID="ltCB2" runat="server" /></span>
            <span class="custombutton" onclick="<asp:Literal ID="ltCBCommand3" runat="server" />"><asp:Image ID="imgCB3" runat="server" /> <asp:Literal ID="ltCB3" runat="server" /></span>
            <span class="custombutton" onclick="<asp:Literal ID="ltCBCommand4" runat="server" />"><asp:Image ID="imgCB4" runat="server" /> <asp:Literal ID="ltCB4" runat="server" /></span>
            <span class="custombutton" onclick="<asp:Literal ID="ltCBCommand5" runat="server" />"><asp:Image ID="imgCB5" runat="server" /> <asp:Literal ID="ltCB5" runat="server" /></span>
            <span class="custombutton" onclick="<asp:Literal ID="ltCBCommand6" runat="server" />"><asp:Image ID="imgCB6" runat="server" /> <asp:Literal ID="ltCB6" runat="server" /></span>
            <span class="custombutton" onclick="<asp:Literal ID="ltCBCommand7" runat="server" />"><asp:Image ID="imgCB7" runat="server" /> <asp:Literal ID="ltCB7" runat="server" /></span>
        </div>
    </form>
</body>
</html>
