<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="inout_status.aspx.vb" Inherits="BelroLor.inout_status" %>
<%-- The in/out board: the user's status light, today's availability report as its tooltip; a click opens inout.aspx. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - In/Out status</title>
    <style type="text/css">
        .statusOffline, .statusAvailable, .statusAway, .statusAllAway { display: inline-block; padding: 2px 8px; cursor: pointer; }
        .statusOffline { background-color: #bfbfbf; }
        .statusAvailable { background-color: #c6efce; }
        .statusAway { background-color: #ffeb9c; }
        .statusAllAway { background-color: #ffc7ce; }
    </style>

    <script type="text/javascript">

        function onStatusOver() {
        }

        function onStatusOut() {
        }

        function cmdInOut() {
            window.open("inout.aspx", "inout", "width=420,height=420");
        }

        // The frame's tooltip functions, when the page is opened on its own, and the names of the options
        // the status light passes them.
        var ABOVE = "ABOVE", TITLE = "TITLE", BGCOLOR = "BGCOLOR", FOLLOWMOUSE = "FOLLOWMOUSE", DELAY = "DELAY", HEIGHT = "HEIGHT",
            CLICKSTICKY = "CLICKSTICKY", STICKY = "STICKY", DURATION = "DURATION", CLOSEBTN = "CLOSEBTN";
        if (top.Tip == undefined) {
            top.Tip = function (strHTML) { document.getElementById("inoutList").innerHTML = strHTML; };
            top.UnTip = function () { };
        }

    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnQueueID" runat="server" value="0" />
        <input type="hidden" id="hdnGroupID" runat="server" value="0" />
        <input type="hidden" id="hdnUserID" runat="server" value="0" />
        <input type="hidden" id="hdnKey1" runat="server" value="0" />
        <input type="hidden" id="hdnKey2" runat="server" value="0" />
        <input type="hidden" id="hdnKey3" runat="server" value="0" />
        <div id="inoutStatus" runat="server" onclick="cmdInOut();">In/Out</div>
        <div id="inoutList" runat="server"></div>
    </form>
</body>
</html>
