<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="user_timezone.aspx.vb" Inherits="BelroLor.user_timezone" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Time zone and region</title>

    <script type="text/javascript">

        function cmdSave() {
            document.form1.submit();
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
    <form id="form1" runat="server">
        <input type="hidden" id="hdnUpdated" runat="server" value="" />
        <div class="panel">
            <p class="headingText">Time zone and region</p>
            <p>User: <asp:Label ID="lblUsername" runat="server" /></p>
            <div id="divForm">
                <label for="lstTimezone">Time zone</label>
                <asp:DropDownList ID="lstTimezone" runat="server" CssClass="form-control" />
                <label for="lstRegion">Region</label>
                <asp:DropDownList ID="lstRegion" runat="server" CssClass="form-control" />
                <p class="errortext"><asp:Label ID="lblError" runat="server" /></p>
                <input type="button" class="btn btn-primary" value="Save" onclick="cmdSave();" />
            </div>
            <div id="divDone" style="display:none">
                <p class="systemtext">Your time zone and region have been saved. They apply from your next sign-in.</p>
                <p><a href="logout.aspx" target="_top">Sign in again</a></p>
            </div>
        </div>
    </form>
</body>
</html>
