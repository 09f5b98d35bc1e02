<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Logon.aspx.vb" Inherits="BelroLor.Logon1" %>

<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Logon</title>

    <script type="text/javascript">

        function init() {
            var txt = document.getElementById("txtUsername");
            if (txt) txt.focus();
        }

        // Enter in the password box signs in.
        function Check_Keys() {
            if (window.event && window.event.keyCode == 13) {
                cmdSubmit();
                return false;
            }
            return true;
        }

        function cmdSubmit() {
            document.getElementById("btnLogon").click();
        }

    </script>
</head>

<body id="pgBody" runat="server">
    <!-- #INCLUDE FILE="includes/inc_header_ng.aspx" -->
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnPassword" runat="server" value="" />

        <div class="logon-panel">
            <p class="headingText">Sign in</p>
            <p><asp:Label ID="lblAADSignon" runat="server" /></p>

            <asp:Label runat="server" AssociatedControlID="txtUsername" Text="Username" />
            <asp:TextBox ID="txtUsername" runat="server" CssClass="form-control" MaxLength="255" />

            <asp:Label runat="server" AssociatedControlID="txtPassword" Text="Password" />
            <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" CssClass="form-control" MaxLength="255" />

            <asp:CheckBox ID="cboxRemember" runat="server" Text="Remember me on this computer" />

            <p><asp:Label ID="lblLabel1" runat="server" CssClass="errortext" /></p>

            <asp:Button ID="btnLogon" runat="server" Text="Sign in" CssClass="btn btn-primary" />
        </div>
    </form>
    <!-- #INCLUDE FILE="includes/inc_footmain_ng.aspx" -->
    <!-- #INCLUDE FILE="includes/inc_footer_ng.aspx" -->
</body>
</html>
