<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="queue_navbar.aspx.vb" Inherits="BelroLor.queue_navbar" %>
<%-- A queue (or the user's own view: queueid -1/-3/-4/-8) as the main frame's queue selector opens it: the
     queue's skill groups and their users (or the user's queues and skill groups) down the side, with their
     counts, and the list of the chosen group/user's records beside them. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Queue</title>
    <script type="text/javascript">
        // The side tree: one Category per skill group (queue view) or queue (own view), its users or
        // groups as sub-categories (written by the page into the script below).
        var gCategories = [];
        function Category(strNum, strName, strID, blnExpand) {
            this.num = strNum; this.name = strName; this.id = strID; this.expand = blnExpand; this.subs = [];
            gCategories.push(this);
        }
        Category.prototype.addSubCategory = function (strName, strID) { this.subs.push({ name: strName, id: strID }); };

        // The list page of the chosen record type in the frame beside the tree.
        function listPage() {
            switch (document.Form1.lstRecordType.value) {
                case "4": return "Problems.aspx";
                case "8": return "ChangeRequests.aspx";
                case "99": return "tasks.aspx";
                default: return "calls.aspx";
            }
        }

        // A node of the tree: strCat = the category's ID, strSub = the sub-category's ID (-1 = none).
        // The queue view: category = skill group, sub = user; the own view: category = queue, sub = skill group.
        function subcatupdate(strRoot, strCat, strSub) {
            var f = document.Form1, q = f.hdnQueueID.value, url;
            if (f.txtDisplayMode.value == "1") {
                if (strCat == "-1" || strCat == "0" && strSub == "-1") url = listPage() + "?custommode=50";
                else url = listPage() + "?custommode=50&queueid=" + strCat + (strSub != "-1" ? "&groupid=" + strSub : "");
            } else {
                url = listPage() + "?queueid=" + q;
                if (strCat != "-1") url += "&groupid=" + strCat;
                if (strSub != "-1") url += "&userid=" + strSub;
            }
            document.getElementById("ifmList").src = url;
        }

        function drawTree() {
            var html = "";
            for (var i = 0; i < gCategories.length; i++) {
                var c = gCategories[i];
                html += "<li><a href=\"javascript:subcatupdate('0', '" + c.id + "', '-1');\">" + c.name + "</a>";
                if (c.subs.length > 0) {
                    html += "<ul" + (c.expand ? "" : "") + ">";
                    for (var j = 0; j < c.subs.length; j++)
                        html += "<li><a href=\"javascript:subcatupdate('0', '" + c.id + "', '" + c.subs[j].id + "');\">" + c.subs[j].name + "</a></li>";
                    html += "</ul>";
                }
                html += "</li>";
            }
            document.getElementById("ulTree").innerHTML = html;
        }

        function init() {
            drawTree();
            subcatupdate("0", "-1", "-1");
        }
    </script>
    <script type="text/javascript">
<asp:Literal ID="Literal2" runat="server" />
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="txtDisplayMode" runat="server" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <input type="hidden" id="hdnQueueID" runat="server" />
        <span style="display:none"><asp:Literal ID="Literal1" runat="server" /> <asp:Literal ID="Literal3" runat="server" /> <asp:Literal ID="literal5" runat="server" /></span>
        <div class="navside" style="float:left;width:22%">
            <div><asp:Literal ID="Literal7" runat="server" />: <select id="lstRecordType" runat="server" onchange="subcatupdate('0', '-1', '-1');"></select></div>
            <div><asp:Image ID="imgRoot" runat="server" /> <asp:Literal ID="literal4" runat="server" /></div>
            <div><asp:Literal ID="Literal6" runat="server" /></div>
            <ul id="ulTree"></ul>
        </div>
        <iframe id="ifmList" name="ifmList" style="float:left;width:76%;height:90vh;border:0" src="about:blank"></iframe>
    </form>
</body>
</html>
