<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="watcher.triggers.aspx.vb" Inherits="BelroLor.watcher_triggers" %>
<%-- Which system actions notify watchers (tbl_SystemActions.Watchers): one box per action; Save posts them. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Watcher triggers</title>
</head>
<body>
    <form id="form1" runat="server">
        <div class="panel">
            <p class="headingText">Actions that notify watchers</p>
            <asp:GridView ID="gvWatcherType" runat="server" AutoGenerateColumns="false" CssClass="table">
                <Columns>
                    <asp:BoundField DataField="ActionID" HeaderText="ID" />
                    <asp:BoundField DataField="ActionName" HeaderText="Action" />
                    <asp:TemplateField HeaderText="Notify watchers"><ItemTemplate><asp:CheckBox ID="chkWatcher" runat="server" /></ItemTemplate></asp:TemplateField>
                </Columns>
            </asp:GridView>
            <input type="button" id="btnSave" runat="server" class="btn btn-primary" value="Save" onclick="document.form1.submit();" />
            <input type="button" id="btnClose" runat="server" class="btn" value="Close" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
