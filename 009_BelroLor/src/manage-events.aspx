<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage-events.aspx.vb" Inherits="BelroLor.manage_events" %>
<%-- An event (?eventid=N&queueid=N): title, dates, queue, category, text and the queues it is published to (hdnMemlist,
     a comma list of lstCurrent). Save posts the form; the pop-up closes unless hdnErrorMsg comes back. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><asp:Literal ID="LiteralTitle" runat="server" /></title>
    <script type="text/javascript">
        function MoveItem(SelectFrom, SelectTo) {
            var FromList = document.Form1.elements[SelectFrom];
            var ToList = document.Form1.elements[SelectTo];
            if (FromList.selectedIndex == -1) { alert("You have not made a selection from the list"); return; }
            ToList.options[ToList.options.length] = new Option(FromList.options[FromList.selectedIndex].text, FromList.options[FromList.selectedIndex].value);
            FromList.options[FromList.selectedIndex] = null;
            SelectAllTeam();
        }
        function SelectAllTeam() {
            var lst = document.Form1.lstCurrent, listValues = [];
            for (var i = 0; i < lst.options.length; i++) listValues.push(lst.options[i].value);
            document.Form1.hdnMemlist.value = listValues.join(",");
        }
        function cmdSave() {
            var f = document.Form1;
            if (f.txtTitle.value == "") { alert("Please enter a title."); return; }
            SelectAllTeam();
            f.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtEventID" runat="server" />
        <input type="hidden" id="hdnMemlist" runat="server" />
        <input type="hidden" id="hdnErrorMsg" runat="server" />
        <input type="hidden" id="startDate" runat="server" />
        <input type="hidden" id="endDate" runat="server" />
        <table>
            <tr><td>Title</td><td><asp:TextBox ID="txtTitle" runat="server" Columns="60" MaxLength="255" /></td></tr>
            <tr><td>Entered</td><td><asp:TextBox ID="txtDateEntered" runat="server" /> Updated <asp:TextBox ID="txtLastUpdated" runat="server" /></td></tr>
            <tr><td>Start</td><td><asp:TextBox ID="txtStartDate" runat="server" /></td></tr>
            <tr><td>End</td><td><asp:TextBox ID="txtEndDate" runat="server" /></td></tr>
            <tr><td>Queue</td><td><select id="lstQueue" runat="server"></select></td></tr>
            <tr><td>Category</td><td><select id="lstCategory" runat="server"></select></td></tr>
            <tr><td></td><td><asp:CheckBox ID="cboxPublish" runat="server" Text="Publish" />
                <asp:CheckBox ID="cboxTweet" runat="server" Text="Tweet" />
                <asp:CheckBox ID="cboxFacebook" runat="server" Text="Facebook" /></td></tr>
            <tr><td>Event</td><td><asp:TextBox ID="txtEventItem" runat="server" TextMode="MultiLine" Rows="10" Columns="60" /></td></tr>
        </table>
        <p><asp:Literal ID="ltQueueText" runat="server" /></p>
        <table>
            <tr>
                <td><select id="lstAvailable" runat="server" size="8" ondblclick="MoveItem('lstAvailable','lstCurrent')"></select></td>
                <td><input type="button" value="&gt;" onclick="MoveItem('lstAvailable','lstCurrent')" /><br />
                    <input type="button" value="&lt;" onclick="MoveItem('lstCurrent','lstAvailable')" /></td>
                <td><select id="lstCurrent" runat="server" size="8" ondblclick="MoveItem('lstCurrent','lstAvailable')"></select></td>
            </tr>
        </table>
        <input type="button" id="btnOK" runat="server" value="OK" onclick="cmdSave();" />
        <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" />
    </form>
    <script type="text/javascript">
        if (document.Form1.hdnErrorMsg.value != "") alert(document.Form1.hdnErrorMsg.value);
    </script>
</body>
</html>
