<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="show_announcement.aspx.vb" Inherits="BelroLor.show_announcement" %>
<%-- An announcement for the user (?sysmsgid, ?mode: -1 without reply). Closing it logs the display and when to show it
     again (hdnNextDisplay: days, 0 = not again). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Announcement</title>

    <script type="text/javascript">

        function cmdClose() {
            var f = document.form1;
            f.hdnNextDisplay.value = f.lstRemind.value;
            f.submit();
        }

        function cmdReply(strMessageID) {
            try { top.cmdReplyAnnouncement(strMessageID); } catch (err) { }
        }

        function init() {
            var f = document.form1;
            document.getElementById("spnTitle").innerHTML = f.hdnMessageTitle.value.replace(/&/g, "&amp;").replace(/</g, "&lt;");
            // Logged: the window's work is done.
            if (f.hdnAnnouncementCount.value != "" && f.hdnAnnouncementCount.value != "0") {
                try { window.opener.cmdNextAnnouncement(); } catch (err) { }
                window.close();
            }
        }

    </script>
</head>
<body onload="init();">
    <form id="form1" runat="server">
        <input type="hidden" id="hdnAnnouncementCount" runat="server" value="0" />
        <input type="hidden" id="hdnMessageID" runat="server" value="0" />
        <input type="hidden" id="hdnMessageTitle" runat="server" value="" />
        <input type="hidden" id="hdnNextDisplay" runat="server" value="0" />
        <input type="hidden" id="hdnStartTime" runat="server" value="" />
        <input type="hidden" id="hdnEndTime" runat="server" value="" />
        <input type="hidden" id="hdnMode" runat="server" value="0" />
        <div id="divMessage" runat="server" class="panel">
            <p class="headingText"><span id="spnTitle"></span> <asp:HyperLink ID="lnkReply" runat="server" ToolTip="Reply" /></p>
            <p class="systemtext">From <asp:Label ID="lblStart" runat="server" /> to <asp:Label ID="lblEnd" runat="server" /></p>
            <div id="divSysMessage" runat="server"></div>
            <p>
                Remind me
                <select id="lstRemind">
                    <option value="0">never</option>
                    <option value="1">tomorrow</option>
                    <option value="7">in a week</option>
                </select>
                <input type="button" value="Close" onclick="cmdClose();" />
            </p>
        </div>
    </form>
</body>
</html>
