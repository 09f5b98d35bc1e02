<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_news.aspx.vb" Inherits="BelroLor.manage_news" %>
<%-- A hot-news item (?newsid, or a new one) and the queues it is published to (hdnMemlist). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><asp:Literal ID="LiteralTitle" runat="server" /></title>

    <script type="text/javascript">

        // Moves the selected queues from one list to the other.
        function MoveItem(strFrom, strTo) {
            var lstFrom = document.getElementById(strFrom), lstTo = document.getElementById(strTo);
            for (var i = lstFrom.options.length - 1; i >= 0; i--) {
                if (lstFrom.options[i].selected) {
                    var opt = lstFrom.options[i];
                    lstFrom.remove(i);
                    lstTo.add(new Option(opt.text, opt.value));
                }
            }
        }

        function cmdOK() {
            var f = document.Form1, lst = f.lstCurrent, aryIDs = [];
            for (var i = 0; i < lst.options.length; i++) aryIDs.push(lst.options[i].value);
            f.hdnMemlist.value = aryIDs.join(",");
            f.startDate.value = f.field4.value + "-" + f.field3.value + "-" + f.field2.value;
            f.endDate.value = f.field7.value + "-" + f.field6.value + "-" + f.field5.value;
            f.submit();
        }

        function cmdCancel() {
            window.close();
        }

    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtNewsID" runat="server" value="0" />
        <input type="hidden" id="hdnMemlist" runat="server" value="" />
        <input type="hidden" id="startDate" runat="server" value="" />
        <input type="hidden" id="endDate" runat="server" value="" />
        <div class="panel">
            <p class="headingText">Manage News Item</p>
            <label for="txtTitle">Title</label>
            <asp:TextBox ID="txtTitle" runat="server" CssClass="form-control" MaxLength="255" />
            <label>Entered</label> <asp:TextBox ID="txtDateEntered" runat="server" />
            <label>Last updated</label> <asp:TextBox ID="txtLastUpdated" runat="server" />
            <p>
                Start date
                <select id="field2" runat="server"></select>
                <select id="field3" runat="server"></select>
                <select id="field4" runat="server"></select>
                End date
                <select id="field5" runat="server"></select>
                <select id="field6" runat="server"></select>
                <select id="field7" runat="server"></select>
            </p>
            <label for="lstQueue"><asp:Literal ID="ltQueueText" runat="server" /></label>
            <select id="lstQueue" runat="server"></select>
            <label for="lstCategory">Category</label>
            <select id="lstCategory" runat="server"></select>
            <label for="lstNewsColour">Colour</label>
            <select id="lstNewsColour" runat="server"></select>
            <p>
                <asp:CheckBox ID="cboxPublish" runat="server" Text="Publish" />
                <asp:CheckBox ID="cboxTweet" runat="server" Text="Tweet" />
                <asp:CheckBox ID="cboxFacebook" runat="server" Text="Facebook" />
                <input type="checkbox" id="cboxEnablePublicAccess" runat="server" /> Public access
            </p>
            <label for="txtNewsItem">News</label>
            <asp:TextBox ID="txtNewsItem" runat="server" TextMode="MultiLine" Rows="6" CssClass="form-control" />
            <table>
                <tr>
                    <td>Available<br /><select id="lstAvailable" runat="server" multiple="true" size="6"></select></td>
                    <td>
                        <input type="button" value="&gt;" onclick="MoveItem('lstAvailable', 'lstCurrent');" /><br />
                        <input type="button" value="&lt;" onclick="MoveItem('lstCurrent', 'lstAvailable');" />
                    </td>
                    <td>Published to<br /><select id="lstCurrent" runat="server" multiple="true" size="6"></select></td>
                </tr>
            </table>
            <input type="button" id="btnOK" runat="server" value="OK" onclick="cmdOK();" />
            <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="cmdCancel();" />
        </div>
    </form>
</body>
</html>
