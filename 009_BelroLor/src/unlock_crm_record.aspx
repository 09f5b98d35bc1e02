<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="unlock_crm_record.aspx.vb" Inherits="BelroLor.unlock_crm_record" EnableEventValidation="false" %>
<%-- Unlock CRM records: ?ParentTypeID=1|2&ParentID=id unlocks that organisation / contact (for its holder or an
     administrator); without them an administrator sees every locked CRM record, each with a lock icon that unlocks it,
     and Unlock all (posts hdnUnlockAll=-1). --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Unlock CRM records</title>
    <script type="text/javascript">
        function CmdUnlockRecord(strParentTypeID, strParentID) {
            window.location = "unlock_crm_record.aspx?ParentTypeID=" + encodeURIComponent(strParentTypeID) + "&ParentID=" + encodeURIComponent(strParentID);
        }
        function cmdUnlockAll() {
            if (!confirm("Unlock every CRM record?")) return;
            document.Form1.hdnUnlockAll.value = "-1";
            document.Form1.submit();
        }
        function CmdRecordClick(row) { }
        function init() {
            // Unlocking one record (from a list's lock icon): back to where it was opened.
            if (document.Form1.hdnParentID.value != "" && window.opener) { try { window.opener.location.reload(); } catch (e) { } window.close(); }
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnParentTypeID" runat="server" />
        <input type="hidden" id="hdnParentID" runat="server" />
        <input type="hidden" id="hdnUnlockAll" runat="server" />
        <asp:GridView ID="gvLockedRecords" runat="server" AutoGenerateColumns="false" GridLines="None" CellPadding="2">
            <Columns>
                <asp:TemplateField><ItemTemplate><asp:Image ID="imgType" runat="server" /> <asp:Image ID="imgLock" runat="server" ImageUrl="images/lock.png" /></ItemTemplate></asp:TemplateField>
                <asp:BoundField DataField="Name" HeaderText="Name" />
            </Columns>
        </asp:GridView>
        <asp:Label ID="lblSysMsg" runat="server" Text="No CRM records are locked." Visible="false" />
        <input type="button" id="btnUnlockAll" runat="server" value="Unlock all" onclick="cmdUnlockAll();" />
    </form>
</body>
</html>
