<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_versaTutorial.aspx.vb" Inherits="BelroLor.manage_versaTutorial" %>
<%-- A tutorial (guided tour) for administrators: title, published, public access. cmdSave(2) saves and stays,
     cmdSave(1) saves and closes; a slide opened with ?slideid= is shown on the slide tab. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <title><asp:Literal ID="LiteralTitle" runat="server" /></title>
    <link href="css/belrolor.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript">
        function cmdSave(intSaveMode) {
            document.Form1.hdnSaveMode.value = intSaveMode;
            document.Form1.submit();
        }

        function cmdShowTab(intTab) {
            document.getElementById("divTab0").style.display = (intTab == 2) ? "none" : "";
            document.getElementById("divTab2").style.display = (intTab == 2) ? "" : "none";
        }

        function init() {
            if (document.Form1.hdnErrorMsg.value != "") alert(document.Form1.hdnErrorMsg.value);
            cmdShowTab(document.Form1.hdnDefaultTab.value);
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" method="post" runat="server">
        <input type="hidden" id="hdnTutorialID" runat="server" value="0" />
        <input type="hidden" id="hdnSaveMode" runat="server" value="0" />
        <input type="hidden" id="hdnErrorMsg" runat="server" />
        <input type="hidden" id="hdnDefaultTab" runat="server" value="0" />
        <p><a href="javascript:cmdShowTab(0);">Tutorial</a> | <a href="javascript:cmdShowTab(2);">Slide</a></p>
        <div id="divTab0">
            <table cellpadding="3" cellspacing="0">
                <tr><td>Title</td><td><asp:TextBox ID="txtTitle" runat="server" CssClass="Textbox" Width="300" /></td></tr>
                <tr><td>Entered</td><td><asp:TextBox ID="txtDateEntered" runat="server" CssClass="Textbox" /></td></tr>
                <tr><td>Last updated</td><td><asp:TextBox ID="txtLastUpdated" runat="server" CssClass="Textbox" /></td></tr>
                <tr><td></td><td><asp:CheckBox ID="cboxPublish" runat="server" Text="Published" /></td></tr>
                <tr><td></td><td><asp:CheckBox ID="cboxEnablePublicAccess" runat="server" Text="Public access" /></td></tr>
            </table>
        </div>
        <div id="divTab2" style="display: none">
            <input type="hidden" id="hdnSlideID" runat="server" value="0" />
            <p>Slide title<br /><input type="text" id="txtSlideTitle" runat="server" class="Textbox" /></p>
            <p>Slide text<br /><textarea id="txtSlideBody" runat="server" rows="10" cols="60"></textarea></p>
        </div>
        <p>
            <input type="button" value="Save" onclick="cmdSave(2);" />
            <input type="button" id="btnOK" runat="server" value="OK" onclick="cmdSave(1);" />
            <input type="button" value="Cancel" onclick="window.close();" />
        </p>
    </form>
</body>
</html>
