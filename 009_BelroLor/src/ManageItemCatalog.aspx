<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ManageItemCatalog.aspx.vb" Inherits="BelroLor.ManageItem" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Quote item</title>
    <script type="text/javascript">
        // Unit price = unit cost plus the price modifier (percent); the server's btnUpdate saves the item.
        function CmdPrice() {
            var f = document.form1;
            var c = parseFloat(f.txtUnitCost.value) || 0, m = parseFloat(f.txtPriceModifier.value) || 0;
            f.txtUnitPrice.value = (c * (1 + m / 100)).toFixed(2);
        }
        function CmdCheck() {
            var f = document.form1;
            if (isNaN(parseFloat(f.txtQuantity.value)) || isNaN(parseFloat(f.txtUnitCost.value))) { alert("Please enter a quantity and a unit cost."); return false; }
            if (f.txtUnitPrice.value == "") CmdPrice();
            return true;
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnQuoteID" runat="server" />
        <input type="hidden" id="hdnQuoteItemID" runat="server" />
        <input type="hidden" id="hdnEditCheck" runat="server" />
        <input type="hidden" id="hdnContactIDGUID" runat="server" />
        <input type="hidden" id="hdnClose" runat="server" />
        <table>
            <tr><td>Quantity</td><td><input type="text" id="txtQuantity" runat="server" value="1" /></td></tr>
            <tr><td>Code</td><td><input type="text" id="txtCode" runat="server" /></td></tr>
            <tr><td>Description</td><td><textarea id="txtDescription" runat="server" rows="3" cols="50"></textarea></td></tr>
            <tr><td>Unit cost</td><td><input type="text" id="txtUnitCost" runat="server" onchange="CmdPrice();" /></td></tr>
            <tr><td>Price modifier (%)</td><td><input type="text" id="txtPriceModifier" runat="server" value="0" onchange="CmdPrice();" /></td></tr>
            <tr><td>Tax rate (%)</td><td><input type="text" id="txtTaxRate" runat="server" value="0" /></td></tr>
            <tr><td>Unit price</td><td><input type="text" id="txtUnitPrice" runat="server" /></td></tr>
        </table>
        <asp:Button ID="btnUpdate" runat="server" Text="Save" OnClientClick="return CmdCheck();" />
        <asp:Button ID="btnCancel" runat="server" Text="Cancel" OnClientClick="window.close(); return false;" />
    </form>
    <script type="text/javascript">
        if (document.form1.hdnClose.value == "1") {
            try { if (window.opener && !window.opener.closed) window.opener.location.reload(); } catch (e) { }
            window.close();
        }
    </script>
</body>
</html>
