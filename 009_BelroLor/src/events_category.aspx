<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="events_category.aspx.vb" Inherits="BelroLor.events_category" %>
<%-- Event categories (administrators only): every postback saves the form (hdnCategoryID empty = new), ?catid=N loads one. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Event categories</title>
    <script type="text/javascript">
        var intSelected = 0;
        function CmdRecordClick(row) { }
        function CmdRowSelected(intID) { window.location = "events_category.aspx?catid=" + intID; }
        function CmdSave() {
            var f = document.form1;
            if (f.txtTitle.value == "") { alert("Please enter a title."); return; }
            f.hdnSave.value = "1";
            f.submit();
        }
        function CmdNew() { window.location = "events_category.aspx"; }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnMode" runat="server" />
        <input type="hidden" id="hdnCategoryID" runat="server" />
        <input type="hidden" id="hdnSave" runat="server" />
        <input type="hidden" id="hdnBrowse" runat="server" />
        <input type="hidden" id="hdnSortBy" runat="server" />
        <input type="hidden" id="hdnMaxPages" runat="server" />
        <input type="hidden" id="hdnDir" runat="server" />
        <input type="button" value="New" onclick="CmdNew()" /> <input type="button" value="Save" onclick="CmdSave()" />
        <asp:Label ID="lblSysMsg" runat="server" />
        <table>
            <tr><td id="tab2" runat="server">Details</td><td id="tab3" runat="server">Social</td></tr>
        </table>
        <table>
            <tr><td>ID</td><td><input type="text" id="txtCategoryID" runat="server" readonly="readonly" value="Auto" /></td></tr>
            <tr><td>Title</td><td><input type="text" id="txtTitle" runat="server" size="50" /></td></tr>
            <tr><td>Description</td><td><textarea id="txtDescription" runat="server" rows="4" cols="50"></textarea></td></tr>
            <tr><td>Twitter from</td><td><input type="text" id="txtTwitterFrom" runat="server" /></td></tr>
            <tr><td>Twitter to</td><td><input type="text" id="txtTwitterTo" runat="server" /></td></tr>
            <tr><td>Twitter cc</td><td><input type="text" id="txtTwitterCc" runat="server" /></td></tr>
            <tr><td>Twitter bcc</td><td><input type="text" id="txtTwitterBcc" runat="server" /></td></tr>
            <tr><td>Twitter subject</td><td><select id="lstTwitterSubject" runat="server"></select></td></tr>
            <tr><td>Twitter body</td><td><select id="lstTwitterBody" runat="server"></select></td></tr>
            <tr><td>Facebook from</td><td><input type="text" id="txtFacebookFrom" runat="server" /></td></tr>
            <tr><td>Facebook to</td><td><input type="text" id="txtFacebookTo" runat="server" /></td></tr>
            <tr><td>Facebook cc</td><td><input type="text" id="txtFacebookCc" runat="server" /></td></tr>
            <tr><td>Facebook bcc</td><td><input type="text" id="txtFacebookBcc" runat="server" /></td></tr>
            <tr><td>Facebook subject</td><td><select id="lstFacebookSubject" runat="server"></select></td></tr>
            <tr><td>Facebook body</td><td><select id="lstFacebookBody" runat="server"></select></td></tr>
        </table>
        <p><asp:Label ID="lblNumRecords" runat="server" /> categories</p>
        <asp:GridView ID="gvCategoryList" runat="server" AutoGenerateColumns="false" CssClass="table">
            <Columns>
                <asp:BoundField DataField="CategoryID" HeaderText="ID" />
                <asp:BoundField DataField="CategoryTitle" HeaderText="Title" />
                <asp:BoundField DataField="HasTweet" HeaderText="Twitter" />
                <asp:BoundField DataField="HasFacebook" HeaderText="Facebook" />
            </Columns>
        </asp:GridView>
    </form>
</body>
</html>
