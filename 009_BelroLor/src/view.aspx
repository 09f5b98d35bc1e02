<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="view.aspx.vb" Inherits="BelroLor.ViewCorrespondence" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# strPageTitle %></title>
    <script type="text/javascript">
        // One correspondence (mode 1 reading pane: opening it marks it read; mode 2 read-only). Its commands
        // post hdnFlagID, hdnIsUnRead (1/0) or hdnCategoryID (cmdCategoryItem) and the page saves them.
        function cmdPost(strField, strValue) { document.form1[strField].value = strValue; document.form1.submit(); }
        function cmdCategoryItem(strItem, intCategoryID) { cmdPost("hdnCategoryID", intCategoryID); }
        function cmdMarkEmailStatus() { cmdPost("hdnIsUnRead", document.getElementById("divMarkEmailStatus").innerText == "Mark As Read" ? "0" : "1"); }
        function mouseOver(strID) { document.getElementById(strID).style.backgroundColor = "#ddeeff"; }
        function mouseOut(strID) { document.getElementById(strID).style.backgroundColor = ""; }
        function CmdSave() { document.form1.submit(); }
        function CmdClose() { window.close(); }
        window.onload = function () {
            var strBody = document.form1.hdnHTMLDocument.value;
            var d1 = document.getElementById("divMessageBody1"), d2 = document.getElementById("divMessageBody2");
            if (d1) d1.innerHTML = strBody;
            if (d2) d2.innerHTML = strBody;
        };
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnContactID" runat="server" />
        <input type="hidden" id="hdnOrganizationID" runat="server" />
        <input type="hidden" id="hdnCorrespondenceID" runat="server" />
        <input type="hidden" id="hdnReadonly" runat="server" />
        <input type="hidden" id="hdnGroupOwnerIDList" runat="server" />
        <input type="hidden" id="hdnFlagID" runat="server" />
        <input type="hidden" id="hdnIsUnRead" runat="server" />
        <input type="hidden" id="hdnCategoryID" runat="server" />
        <input type="hidden" id="hdnHTMLDocument" runat="server" />
        <input type="hidden" id="hdnMode" runat="server" />
        <div id="divReadonly" runat="server">
            <h3><span id="divCategory1" runat="server"></span> <img id="imgRFlag" runat="server" src="images/spacer.gif" alt="" /> <%# strSubject %></h3>
            <p>From <%# strMailFrom %>, <%# strMailSent %><br />To <%# strMailTo %><br />Cc <%# strMailCc %></p>
            <table><tr id="trAttachment1" runat="server"><td><div id="divAttachments1" runat="server"></div></td></tr></table>
            <div id="divMessageBody2" runat="server"></div>
        </div>
        <div id="divMain" runat="server">
            <asp:PlaceHolder ID="plc1" runat="server" />
            <p>
                <a href="javascript:cmdMarkEmailStatus()"><img id="imgMarkEmailStatus" runat="server" src="images/spacer.gif" alt="" /> <span id="divMarkEmailStatus" runat="server"></span></a>
                <a href="javascript:cmdPost('hdnFlagID', '1')">Flag</a> <a href="javascript:cmdPost('hdnFlagID', '0')">Clear flag</a>
            </p>
            <table>
                <tr><td colspan="2"><h3><%# strSubject %></h3></td></tr>
                <tr><td>From</td><td><%# strMailFrom %></td></tr>
                <tr><td>Sent</td><td><%# strMailSent %></td></tr>
                <tr><td>To</td><td><%# strMailTo %></td></tr>
                <tr><td>Cc</td><td><%# strMailCc %></td></tr>
                <tr><td>Bcc</td><td><%# strMailBcc %></td></tr>
                <tr id="trCategory" runat="server"><td>Category</td><td><span id="divCategory2" runat="server"></span> <%# strCategoryName %> <img id="imgFlag" runat="server" src="images/spacer.gif" alt="" /></td></tr>
                <tr id="trAttachHR" runat="server"><td colspan="2"><hr /></td></tr>
                <tr id="trAttachment2" runat="server"><td>Attachments</td><td><div id="divAttachments2" runat="server"></div></td></tr>
            </table>
            <div id="divMessageBody1" runat="server"></div>
            <div id="divCategoryData" runat="server" style="display:none"></div>
        </div>
    </form>
</body>
</html>
