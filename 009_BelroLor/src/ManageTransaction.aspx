<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage.aspx.vb" Inherits="BelroLor.ManageTransaction" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Contract transactions</title>
    <script type="text/javascript">
        // A contract's money (shown in ManageContract's transactions tab): hdnSave 1 saves the form's
        // transaction, hdnDelete 1 deletes it; hdnDir -1/+1 pages, hdnSortBy sorts (negative: descending).
        function CmdSave() {
            var f = document.Form1;
            if (f.hdnReadonly.value == "1") return;
            if (f.txtTransName.value == "") { alert("Please enter a name."); return; }
            f.hdnSave.value = "1";
            f.submit();
        }
        function CmdDelete() {
            var f = document.Form1;
            if (f.hdnReadonly.value == "1" || !confirm("Delete this transaction?")) return;
            f.hdnDelete.value = "1";
            f.submit();
        }
        function CmdPage(intDir) { document.Form1.hdnDir.value = intDir; document.Form1.submit(); }
        function CmdSort(intSortBy) { document.Form1.hdnSortBy.value = intSortBy; document.Form1.submit(); }
        function CmdRecordClick(o) { }
        function CmdEditTransaction(intID) {
            location.href = "ManageTransaction.aspx?ContractID=" + document.Form1.hdnContractID.value + "&TransactionID=" + intID;
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnReadonly" runat="server" value="0" />
        <input type="hidden" id="hdnTransactionID" runat="server" />
        <input type="hidden" id="hdnContractID" runat="server" />
        <input type="hidden" id="hdnMaxPages" runat="server" value="1" />
        <input type="hidden" id="hdnSortBy" runat="server" value="1" />
        <input type="hidden" id="hdnDir" runat="server" value="0" />
        <input type="hidden" id="hdnSave" runat="server" />
        <input type="hidden" id="hdnDelete" runat="server" />
        <table>
            <tr><td>Name</td><td><input type="text" id="txtTransName" runat="server" /></td>
                <td>Date</td><td><input type="text" id="txtTransDate" runat="server" /></td></tr>
            <tr><td>Account code</td><td><select id="selAccountCode" runat="server"></select></td>
                <td>Tax code</td><td><select id="selTaxCode" runat="server"></select></td></tr>
            <tr><td>Credit</td><td><input type="text" id="txtCredit" runat="server" /></td>
                <td>Debit</td><td><input type="text" id="txtDebit" runat="server" /></td></tr>
            <tr><td>Hours</td><td><input type="text" id="txtHours" runat="server" /></td></tr>
            <tr><td>Description</td><td colspan="3"><asp:TextBox ID="txtTransDescription" runat="server" TextMode="MultiLine" Rows="2" Columns="60" /></td></tr>
            <tr><td>Notes</td><td colspan="3"><asp:TextBox ID="txtTransNotes" runat="server" TextMode="MultiLine" Rows="2" Columns="60" /></td></tr>
        </table>
        <input type="button" value="Save" onclick="CmdSave();" />
        <input type="button" id="btnDelete" runat="server" value="Delete" onclick="CmdDelete();" />
        <p>
            <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="CmdPage(-1);" />
            Page <select id="lstPageNum" runat="server" onchange="document.Form1.submit();"></select>
            <input type="button" id="btnNext" runat="server" value="&gt;" onclick="CmdPage(1);" />
            <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
            (<asp:Label ID="lblNumRecords" runat="server" /> transactions)
        </p>
        <asp:GridView ID="gvTransactions" runat="server" AutoGenerateColumns="false" GridLines="None">
            <Columns>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblTransactionName" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblAccountCode" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblCredit" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblDebit" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblDate" runat="server" /></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
        <asp:Label ID="lblSysMsg" runat="server" Text="No transactions." />
    </form>
</body>
</html>
