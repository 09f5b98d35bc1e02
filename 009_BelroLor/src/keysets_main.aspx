<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="keysets_main.aspx.vb" Inherits="BelroLor.keysets_main" %>
<%-- Key sets of a queue (?queueid=N[&key1..3&priority&templateid&updatetemplateid]): the editor above,
     the queue's key sets (keysets.aspx) in the frame below. Add and Import post the frame's form. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Key sets</title>
    <script type="text/javascript">
        var gQueueID = "<%= Me.QueueID %>";

        function cmdAdd() {
            var f = document.Form1;
            frames["frmKeySets"].cmdPost({ queueid: gQueueID, key1: f.lstPrimaryKeys.value, key2: f.lstSecondaryKeys.value,
                key3: f.lstTertiaryKeys.value, priority: f.lstPriority.value, templateid: f.lstCallTemplates.value,
                updatetemplateid: f.lstUpdateTemplates.value, message: f.txtMessage.value, delmode: "0", sourcequeueid: "0" });
        }

        function cmdImport() {
            var f = document.Form1;
            if (f.lstSourceQueues.value != "0") frames["frmKeySets"].cmdPost({ queueid: gQueueID, sourcequeueid: f.lstSourceQueues.value });
        }

        // A key set chosen in the list: this page reopens with its values.
        function cmdShowKeySet(q, k1, k2, k3, p, t, ut) {
            window.location = "keysets_main.aspx?queueid=" + q + "&key1=" + k1 + "&key2=" + k2 + "&key3=" + k3 + "&priority=" + p + "&templateid=" + t + "&updatetemplateid=" + ut;
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <div class="panel">
            <p class="headingText"><asp:Label ID="lblCustLabel1" runat="server" />: <asp:Label ID="lblQueueName" runat="server" /></p>
            <table class="table">
                <tr><td><asp:Label ID="lblCustLabel2" runat="server" /></td><td><asp:DropDownList ID="lstPrimaryKeys" runat="server" CssClass="form-control" /></td>
                    <td><asp:Label ID="lblCustLabel5" runat="server" /></td><td><asp:DropDownList ID="lstPriority" runat="server" CssClass="form-control" /></td></tr>
                <tr><td><asp:Label ID="lblCustLabel3" runat="server" /></td><td><asp:DropDownList ID="lstSecondaryKeys" runat="server" CssClass="form-control" /></td>
                    <td><asp:Label ID="lblCustLabel6" runat="server" /></td><td><asp:DropDownList ID="lstCallTemplates" runat="server" CssClass="form-control" /></td></tr>
                <tr><td><asp:Label ID="lblCustLabel4" runat="server" /></td><td><asp:DropDownList ID="lstTertiaryKeys" runat="server" CssClass="form-control" /></td>
                    <td>Update template</td><td><asp:DropDownList ID="lstUpdateTemplates" runat="server" CssClass="form-control" /></td></tr>
                <tr><td>Message</td><td colspan="3"><textarea id="txtMessage" runat="server" class="form-control" rows="3"></textarea></td></tr>
            </table>
            <input type="button" id="btnAdd" runat="server" class="btn btn-primary" value="Add / Update" onclick="cmdAdd();" />
            Copy the key sets of <asp:DropDownList ID="lstSourceQueues" runat="server" />
            <input type="button" id="btnImportKeySets" runat="server" class="btn" value="Import" onclick="cmdImport();" />
        </div>
        <iframe name="frmKeySets" src="keysets.aspx?queueid=<%= Me.QueueID %>" class="mainframe"></iframe>
    </form>
</body>
</html>
