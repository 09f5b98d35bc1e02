<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="watchers.aspx.vb" Inherits="BelroLor.Watchers" %>
<%-- People copied on events (?watchertype=1 queue|2 skill group of a queue|3 one record|4 new records of a
     queue &queueid&groupid&recordid&recordtypeid): Add posts an e-mail address; the current watchers are
     listed (and removed) in watcherlist.aspx below. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Watchers</title>
    <script type="text/javascript">
        function cmdAdd() {
            if (document.Form1.txtEmailAddress.value != "") document.Form1.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" name="watchertype" value="<%= intWatcherType %>" />
        <input type="hidden" name="queueid" value="<%= intQueueID %>" />
        <input type="hidden" name="groupid" value="<%= intGroupID %>" />
        <input type="hidden" name="recordid" value="<%= intRecordID %>" />
        <input type="hidden" name="recordtypeid" value="<%= intRecordTypeID %>" />
        <div class="panel">
            <p class="headingText"><asp:Label ID="lblWatcherType" runat="server" /></p>
            <label for="txtEmailAddress">E-mail address</label>
            <asp:TextBox ID="txtEmailAddress" runat="server" CssClass="form-control" />
            <input type="button" class="btn btn-primary" value="Add" onclick="cmdAdd();" />
            <iframe name="frmWatchers" class="mainframe" src="watcherlist.aspx?watchertype=<%= intWatcherType %>&queueid=<%= intQueueID %>&groupid=<%= intGroupID %>&recordid=<%= intRecordID %>&recordtypeid=<%= intRecordTypeID %>"></iframe>
        </div>
    </form>
</body>
</html>
