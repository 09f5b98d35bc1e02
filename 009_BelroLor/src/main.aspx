<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="main.aspx.vb" Inherits="BelroLor.main" %>
<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls" Assembly="BelroLor" %>

<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <link id="cssOSStyle" runat="server" href="css/belrolor.css" rel="stylesheet" type="text/css" />
    <title><asp:Literal runat="server" ID="ltPageTitle" /></title>

    <script type="text/javascript">

        function cmdBrowseTo(strURL) {
            document.getElementById("ifmMain").src = strURL;
        }

        // The queue selector and the queue menu items: the list of that queue (or view) in the frame.
        function cmdUpdateQueue(strQueueID) {
            var lst = document.Form1.lstQueue;
            for (var i = 0; i < lst.options.length; i++) {
                if (lst.options[i].value == strQueueID) lst.selectedIndex = i;
            }
            // My Timesheet (-100) and My Calendar (-6): their navigation pages; a versaBoard (-10000 - its ID): the board.
            if (strQueueID == "-100") cmdBrowseTo("nav.aspx");
            else if (strQueueID == "-6") cmdBrowseTo("versaCalendar_Nav.aspx");
            else if (strQueueID <= -10000) cmdBrowseTo("modules/versaBoard/versaBoard.aspx?versaboardid=" + (-10000 - strQueueID) + "&pageid=1");
            else cmdBrowseTo("queue_navbar.aspx?queueid=" + strQueueID + "&recordtypeid=1");
        }

        function vm_closeSubMenus(strMenu, intLevel) {
        }

        function cmdFooterLinkHover(obj, intMode) {
            obj.style.textDecoration = (intMode == 1) ? "underline" : "none";
        }

        function CmdOpenChat() {
            window.open("ChatRoom.aspx", "versaChat", "width=800,height=600");
        }

        function cmdChangePassword() {
            cmdBrowseTo("ChangePassword.aspx");
        }

        function cmdLogout() {
            document.Form1.hdnLogout.value = "1";
            cmdSystemLogout("logout.aspx");
        }

        // The session ends after gSystemTimeout minutes without a request: the time-out page.
        function init() {
            var gSystemTimeout = parseInt(document.getElementById("spnSystemTimeout").innerHTML, 10);
            var chg = document.Form1.hdnChgPwd.value;
            if (chg == "1") {
                cmdChangePassword();
            } else {
                if (chg == "-1") document.getElementById("divPwdExpiry").style.display = "";
                // My Home: the navigation page the My Home Navigation setting names (it frames its own pages), else My Home Main.
                var def = document.Form1.hdnMyHome.value == "1" ? (document.Form1.hdnMyHomeNavigation.value || document.Form1.hdnMyHomeMain.value) : "";
                if (def != "") cmdBrowseTo(def);
                else if (document.Form1.hdnDefaultQueueID.value != "" && document.Form1.hdnDefaultQueueID.value != "0") cmdUpdateQueue(document.Form1.hdnDefaultQueueID.value);
            }
            if (gSystemTimeout > 0) window.setTimeout(function () { window.location = "timeout.aspx"; }, gSystemTimeout * 60000);
        }

    </script>
</head>

<body onload="init();">
    <div style="display:none">
        <span id="spnShowTutorial"><asp:Literal runat="server" ID="ltrShowTutorial" /></span>
        <span id="spnDefaultTutorial"><asp:Literal runat="server" ID="ltrDefaultTutorial" /></span>
        <span id="spnSystemTimeout"><%= strSystemTimeout %></span>
        <span id="spnMaxFooterMenu"><%= MaxFooterMenu %></span>
    </div>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtUserID" runat="server" />
        <input type="hidden" id="hdnDefaultQueueID" runat="server" />
        <input type="hidden" id="hdnPreviewPaneID" runat="server" />
        <input type="hidden" id="hdnReadingPaneID" runat="server" />
        <input type="hidden" id="hdnClock" runat="server" />
        <input type="hidden" id="hdnMyHome" runat="server" />
        <input type="hidden" id="hdnMyHomeNavigation" runat="server" />
        <input type="hidden" id="hdnMyHomeMain" runat="server" />
        <input type="hidden" id="hdnSearchModule" runat="server" />
        <input type="hidden" id="hdnVersaAssets" runat="server" />
        <input type="hidden" id="hdnFormsModule" runat="server" />
        <input type="hidden" id="hdnLogout" runat="server" />
        <input type="hidden" id="hdnChgPwd" runat="server" />
        <input type="hidden" id="hdnSysMessage" runat="server" />
        <input type="hidden" id="hdnCustomView" runat="server" />
        <input type="hidden" id="hdnSetTimezone" runat="server" />

        <!-- Header: the menu, the queue selector, the header buttons and the user -->
        <header id="navbar">
            <span class="navbar-brand"><%= ltPageTitle.Text %></span>
            <asp:PlaceHolder ID="plcMenubar" runat="server" />
            <select id="lstQueue" runat="server" onchange="cmdUpdateQueue(this.value);"></select>
            <div id="divImgButton1" runat="server" style="display:inline-block"><img id="imgButton1" runat="server" src="" alt="" /></div>
            <div id="divImgButton2" runat="server" style="display:inline-block"><img id="imgButton2" runat="server" src="" alt="" /></div>
            <div id="divImgButton3" runat="server" style="display:inline-block"><img id="imgButton3" runat="server" src="" alt="" /></div>
            <div id="divFullscreen" runat="server" style="display:inline-block" title="Full screen" onclick="document.documentElement.requestFullscreen && document.documentElement.requestFullscreen();">[ ]</div>
            <div id="divNotifications" runat="server" style="display:inline-block" title="Notifications"></div>
            <div id="divSettings" runat="server" style="display:inline-block" title="Settings"><img id="imgSettings" runat="server" src="" alt="Settings" /></div>
            <span class="pull-right"><asp:Label ID="lblUserFullName" runat="server" />
                | <a href="javascript:cmdChangePassword();">Change password</a>
                | <a href="javascript:cmdLogout();" id="lnkLogout">Sign out</a></span>
        </header>
        <div id="divPwdExpiry" class="statusbar" style="display:none">Your password expires in <%= PwdExpiryDays %> days. <a href="javascript:cmdChangePassword();">Change it now</a>.</div>

        <!-- Tiles of the home view -->
        <div id="divTiles">
            <div id="tile1" runat="server" class="tile"><span id="tiletab1" runat="server"><asp:Label ID="lblStatus1" runat="server" /> <asp:Literal ID="Literal1" runat="server" /></span></div>
            <div id="tile2" runat="server" class="tile"><span id="tiletab2" runat="server"><asp:Label ID="lblStatus2" runat="server" /> <asp:Literal ID="Literal2" runat="server" /></span></div>
            <div id="tile3" runat="server" class="tile"><span id="tiletab3" runat="server"><asp:Label ID="lblStatus3" runat="server" /> <asp:Literal ID="Literal3" runat="server" /></span></div>
            <div id="tile4" runat="server" class="tile"><span id="tiletab4" runat="server"><asp:Label ID="lblStatus4" runat="server" /> <asp:Literal ID="Literal4" runat="server" /></span></div>
            <div id="tile5" runat="server" class="tile"><span id="tiletab5" runat="server"><asp:Label ID="lblStatus5" runat="server" /> <asp:Literal ID="Literal5" runat="server" /></span></div>
            <div id="tile6" runat="server" class="tile"><span id="tiletab6" runat="server"><asp:Label ID="lblStatus6" runat="server" /></span></div>
            <div id="tile7" runat="server" class="tile"><span id="tiletab7" runat="server"><asp:Label ID="lblStatus8" runat="server" /></span></div>
        </div>
        <div id="divAssets" runat="server"><a href="javascript:cmdBrowseTo('assetmain.aspx');">Assets</a></div>

        <!-- The content frame -->
        <iframe id="ifmMain" name="ifmMain" class="mainframe" src="about:blank"></iframe>

        <!-- Status bar: custom footer menu, chat, availability -->
        <div class="statusbar">
            <asp:Literal ID="ltrCustomFooterMenu" runat="server" />
            <asp:PlaceHolder ID="plcVersaChat" runat="server" />
            <bl:HtmlIframe runat="server" id="ifmAvailabilityStatus" class="IFRAMENoBorder" style="width:0;height:0;border:0" />
            <asp:PlaceHolder ID="plcSystemCode" runat="server" />
        </div>
    </form>
</body>
</html>
