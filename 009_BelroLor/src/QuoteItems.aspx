<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="QuoteItems.aspx.vb" Inherits="BelroLor.QuoteItems" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Quote items</title>
    <script type="text/javascript">
        // The items of a quote (shown in QuoteInterface): a click picks a row (hdnQuoteItemID);
        // hdnRemoveCheck "True" removes it on the postback. Add and Edit open ManageItemCatalog with the quote and
        // its contact (this frame's query), which reloads this list when saved. The totals are kept in the hidden
        // fields and shown in the quote's boxes.
        var objRow = null;
        function CmdRecordClick(o) { if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff"; }
        function setGridValue(o, strID) { document.form1.hdnQuoteItemID.value = strID; }
        function CmdItem(strItemID) {
            if (document.form1.hdnQuoteID.value == "0") { alert("Save the quote first."); return; }
            window.open("ManageItemCatalog.aspx" + location.search + "&QuoteItemID=" + strItemID + (strItemID == "0" ? "" : "&Edit=True"), "quoteitem", "width=520,height=420");
        }
        function CmdEditItem() { var v = document.form1.hdnQuoteItemID.value; if (v != "" && v != "0") CmdItem(v); }
        function CmdRemoveItem() {
            var f = document.form1;
            if (f.hdnQuoteItemID.value == "" || f.hdnQuoteItemID.value == "0" || !confirm("Remove this item?")) return;
            f.hdnRemoveCheck.value = "True";
            f.submit();
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnQuoteItemID" runat="server" />
        <input type="hidden" id="hdnQuoteID" runat="server" value="0" />
        <input type="hidden" id="hdnRemoveCheck" runat="server" />
        <input type="hidden" id="hdnSubTotal" runat="server" />
        <input type="hidden" id="hdnTax" runat="server" />
        <input type="hidden" id="hdnShipping" runat="server" />
        <input type="hidden" id="hdnTotal" runat="server" />
        <asp:GridView ID="gvQuoteItems" runat="server" AutoGenerateColumns="false" AllowSorting="true" GridLines="None"
            OnRowDataBound="gvQuoteItems_RowDataBound">
            <Columns>
                <asp:BoundField DataField="Quantity" HeaderText="Qty" SortExpression="Quantity" />
                <asp:BoundField DataField="Code" HeaderText="Code" SortExpression="Code" />
                <asp:BoundField DataField="Description" HeaderText="Description" SortExpression="Description" />
                <asp:BoundField DataField="UnitPrice" HeaderText="Unit price" SortExpression="UnitPrice" DataFormatString="{0:N2}" />
                <asp:BoundField DataField="TaxRate" HeaderText="Tax %" SortExpression="TaxRate" />
                <asp:BoundField DataField="LineTotal" HeaderText="Total" SortExpression="LineTotal" DataFormatString="{0:N2}" />
            </Columns>
        </asp:GridView>
        <input type="button" value="Add item" onclick="CmdItem('0');" /> <input type="button" value="Edit item" onclick="CmdEditItem();" />
        <input type="button" value="Remove item" onclick="CmdRemoveItem();" />
    </form>
    <script type="text/javascript">
        try { var p = parent.document.Form1, f = document.form1; p.txtSubTotal.value = f.hdnSubTotal.value; p.txtTax.value = f.hdnTax.value; p.txtShipping.value = f.hdnShipping.value; p.txtTotal.value = f.hdnTotal.value; } catch (e) { }
    </script>
</body>
</html>
