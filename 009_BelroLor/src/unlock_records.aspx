<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="unlock_records.aspx.vb" Inherits="BelroLor.unlock_records" EnableEventValidation="false" %>
<%-- Unlock records: a single call / problem / change request by number, all the user's own, all of the user's
     queues, or (administrators) all; OK posts the choice. Administrators also see the locked CRM contacts and
     organisations: a lock icon opens this page with ?parenttypeid&parentid (that record is unlocked), Unlock all
     posts hdnUnlockAllCRM=-1. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Unlock records</title>
    <script type="text/javascript">
        function cmdOK() {
            var f = document.Form1;
            if (f.lstUnlockRecordType.value == "1" && isNaN(parseInt(f.txtRecordNumber.value, 10))) { alert("Enter the record number."); return; }
            f.submit();
        }
        function cmdUnlockType() {
            var f = document.Form1;
            f.txtRecordNumber.disabled = f.lstUnlockRecordType.value != "1";
        }
        function CmdUnlockCRMRecord(strParentTypeID, strParentID) {
            window.location = "unlock_records.aspx?parenttypeid=" + encodeURIComponent(strParentTypeID) + "&parentid=" + encodeURIComponent(strParentID);
        }
        function cmdUnlockAll() {
            if (!confirm("Unlock every CRM record?")) return;
            document.Form1.hdnUnlockAllCRM.value = "-1";
            document.Form1.submit();
        }
        function CmdRecordClick(row) { }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <input type="hidden" id="hdnParentTypeID" runat="server" />
        <input type="hidden" id="hdnParentID" runat="server" />
        <input type="hidden" id="hdnUnlockAllCRM" runat="server" />
        <table>
            <tr><td>Record type</td><td><select id="lstRecordType" runat="server"></select></td></tr>
            <tr><td>Unlock</td><td><select id="lstUnlockRecordType" runat="server" onchange="cmdUnlockType();"></select></td></tr>
            <tr><td>Number</td><td><input type="text" id="txtRecordNumber" runat="server" size="10" /></td></tr>
        </table>
        <input type="button" id="btnOK" runat="server" value="OK" onclick="cmdOK();" />
        <input type="button" id="btnCancel" runat="server" value="Close" onclick="window.close();" />
        <h4>Locked CRM records</h4>
        <asp:GridView ID="gvLockedRecords" runat="server" AutoGenerateColumns="false" GridLines="None" CellPadding="2">
            <Columns>
                <asp:TemplateField><ItemTemplate><asp:Image ID="imgType" runat="server" /> <asp:Image ID="imgLock" runat="server" ImageUrl="images/lock.png" /></ItemTemplate></asp:TemplateField>
                <asp:BoundField DataField="Name" HeaderText="Name" />
            </Columns>
        </asp:GridView>
        <asp:Label ID="lblSysMsg" runat="server" />
        <input type="button" id="btnUnlockAll" runat="server" value="Unlock all CRM records" onclick="cmdUnlockAll();" />
    </form>
</body>
</html>
