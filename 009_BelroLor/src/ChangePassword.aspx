<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ChangePassword.aspx.vb" Inherits="BelroLor.change_password" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Change password</title>

    <script type="text/javascript">

        function cmdSave() {
            var f = document.form1;
            if (f.txtNew.value == "") {
                document.getElementById("divClientError").innerHTML = "Please enter a new password.";
                return;
            }
            if (f.txtNew.value != f.txtRetype.value) {
                document.getElementById("divClientError").innerHTML = "The new passwords do not match.";
                return;
            }
            f.submit();
        }

        function init() {
            if (document.form1.hdnUpdated.value == "1") {
                document.getElementById("divForm").style.display = "none";
                document.getElementById("divDone").style.display = "";
            }
        }

    </script>
</head>
<body onload="init();">
    <form id="form1" runat="server" autocomplete="off">
        <input type="hidden" id="hdnUpdated" runat="server" value="" />
        <div class="logon-panel">
            <p class="headingText">Change password</p>
            <p>User: <asp:Label ID="lblUsername" runat="server" /></p>
            <div id="divForm">
                <label for="txtCurrent">Current password</label>
                <input type="password" id="txtCurrent" runat="server" class="form-control" />
                <label for="txtNew">New password</label>
                <input type="password" id="txtNew" runat="server" class="form-control" />
                <label for="txtRetype">Retype the new password</label>
                <input type="password" id="txtRetype" runat="server" class="form-control" />
                <p class="errortext"><asp:Label ID="lblError" runat="server" /><span id="divClientError"></span></p>
                <input type="button" class="btn btn-primary" value="Change" onclick="cmdSave();" />
            </div>
            <div id="divDone" style="display:none">
                <p class="systemtext" id="pUpdated">Your password has been changed.</p>
            </div>
        </div>
    </form>
</body>
</html>
