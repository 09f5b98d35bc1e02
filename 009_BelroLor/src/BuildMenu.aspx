<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="BuildMenu.aspx.vb" Inherits="BelroLor.BuildMenu" %>
<%-- Draws the menu of menus/menu1.xml as the frame's menu bar: a bar of the top items and, for each, its list,
     shown under the item the mouse is over (with the page's trace of the nodes read above it). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Menu</title>
    <script type="text/javascript">
        var gHide = {};
        function el(strID) { return document.getElementById(strID); }
        // A menu bar item: its list (group) shown under it; the other lists hidden.
        function ShowMB(objCell, strItemID, strGroupID) {
            var g = el(strGroupID), r = objCell.getBoundingClientRect(), t = document.getElementsByTagName("table");
            for (var i = 0; i < t.length; i++) if (t[i].className == "MenuList" && t[i] != g) t[i].style.visibility = "hidden";
            objCell.className = "MenubarItemOver";
            if (!g || g.className != "MenuList") return;
            aspnm_groupMsOver(strGroupID);
            g.style.left = (r.left + window.pageXOffset) + "px";
            g.style.top = (r.bottom + window.pageYOffset) + "px";
            g.style.visibility = "visible";
        }
        function HideMB(objCell, strItemID, strParentGroupID, strGroupID) {
            objCell.className = "MenubarItem";
            aspnm_groupMsOut(strGroupID);
        }
        function aspnm_groupMsOver(strGroupID) { clearTimeout(gHide[strGroupID]); }
        function aspnm_groupMsOut(strGroupID) {
            var g = el(strGroupID);
            if (!g || g.className != "MenuList") return;
            clearTimeout(gHide[strGroupID]);
            gHide[strGroupID] = setTimeout(function () { g.style.visibility = "hidden"; }, 300);
        }
        // A list item: its class (MenuItem / MenuItemOver) and its icon.
        function aspnm_updateCell(strItemID, strClass, strIconID, strIcon) {
            var c = el(strItemID), i = el(strIconID);
            if (c) c.className = strClass;
            if (i && strIcon) i.src = strIcon;
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <asp:PlaceHolder ID="plcMenubar" runat="server" />
        <asp:PlaceHolder ID="plcMenuLists" runat="server" />
    </form>
</body>
</html>
