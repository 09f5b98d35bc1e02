<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="watcherlist.aspx.vb" Inherits="BelroLor.watcherlist" %>
<%-- The watchers of watchers.aspx (same query string); Remove posts the address as "email". --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Watchers</title>
    <script type="text/javascript">
        function cmdRemove(strEmail) {
            document.Form1.email.value = strEmail;
            document.Form1.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" name="email" value="" />
        <input type="hidden" name="watchertype" value="<%= intWatcherType %>" />
        <input type="hidden" name="queueid" value="<%= intQueueID %>" />
        <input type="hidden" name="groupid" value="<%= intGroupID %>" />
        <input type="hidden" name="recordid" value="<%= intRecordID %>" />
        <input type="hidden" name="recordtypeid" value="<%= intRecordTypeID %>" />
        <asp:Label ID="test" runat="server" />
        <asp:DataGrid ID="dgWatchers" runat="server" AutoGenerateColumns="false" ShowHeader="false" CssClass="table">
            <Columns>
                <asp:BoundColumn DataField="Email" />
                <asp:TemplateColumn><ItemTemplate><a href="#" onclick='cmdRemove(<%# HttpUtility.JavaScriptStringEncode(Convert.ToString(Eval("Email")), True) %>); return false;'>Remove</a></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
