<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="keysmain.aspx.vb" Inherits="BelroLor.keysmain" %>
<%-- Keys (categories) of one level (?keylevel=1|2|3): the list (keys.aspx) in a frame; Remove deletes the
     chosen key there. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Keys</title>
    <script type="text/javascript">
        var gKeyID = 0;
        function cmdKeySelected(intKeyID, strKeyName) {
            gKeyID = intKeyID;
            document.getElementById("spnKey").innerHTML = strKeyName.replace(/</g, "&lt;");
        }
        function cmdDelete() {
            if (gKeyID != 0 && confirm("Remove this key?"))
                frames["frmKeys"].location = "keys.aspx?keylevel=<%= Me.KeyLevel %>&del=1&keyid=" + gKeyID;
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <div class="panel">
            <p class="headingText"><asp:Label ID="Label1" runat="server" /></p>
            <p>Chosen: <span id="spnKey"></span> <input type="button" class="btn" value="Remove" onclick="cmdDelete();" /></p>
            <iframe name="frmKeys" src="keys.aspx?keylevel=<%= Me.KeyLevel %>" class="mainframe"></iframe>
        </div>
    </form>
</body>
</html>
