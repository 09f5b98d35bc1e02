<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="quotemain.aspx.vb" Inherits="BelroLor.QuoteMain" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Quotes</title>
    <script type="text/javascript">
        // The quotes of a contact: a click picks one (hdnQuoteID); "Remove" posts hdnRemoveCheck "True" (the quote
        // with its items, addresses, settings and images); a double click opens QuoteInterface; txtDir pages.
        var objRow = null;
        function setGridValue(o, intQuoteID) { if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff"; document.form1.hdnQuoteID.value = intQuoteID; }
        function editQuote(intQuoteID) { window.open("QuoteInterface.aspx?ContactIDGUID=" + document.form1.hdnContactIDGUID.value + "&QuoteID=" + intQuoteID, "_blank", "width=900,height=700"); }
        function cmdNew() { editQuote(0); }
        function cmdRemove() {
            var f = document.form1;
            if (f.hdnQuoteID.value == "0" || !confirm("Remove this quote?")) return;
            f.hdnRemoveCheck.value = "True";
            f.submit();
        }
        function cmdPage(intDir) { document.form1.txtDir.value = intDir; document.form1.submit(); }
        function cmdSort(intOrderBy) { location.href = "quotemain.aspx?ContactIDGUID=" + document.form1.hdnContactIDGUID.value + "&orderbyid=" + intOrderBy; }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnQuoteID" runat="server" />
        <input type="hidden" id="hdnRemoveCheck" runat="server" />
        <input type="hidden" id="hdnContactIDGUID" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" />
        <p>
            <input type="button" value="New quote" onclick="cmdNew();" />
            <input type="button" value="Remove" onclick="cmdRemove();" />
            <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="cmdPage(-1);" />
            Page <select id="lstPageNum" runat="server" onchange="cmdPage(0);"></select>
            <input type="button" id="btnNext" runat="server" value="&gt;" onclick="cmdPage(1);" />
            <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
            (<asp:Label ID="lblNumRecords" runat="server" /> quotes)
        </p>
        <asp:GridView ID="gvQuote" runat="server" AutoGenerateColumns="false" GridLines="None" OnRowDataBound="gvQuote_RowDataBound">
            <Columns>
                <asp:BoundField DataField="QuoteID" />
                <asp:BoundField DataField="Name" />
                <asp:TemplateField />
                <asp:BoundField DataField="LastUpdated" />
                <asp:BoundField DataField="QuoteStatusID" />
                <asp:BoundField DataField="QuoteTotal" DataFormatString="{0:N2}" />
                <asp:TemplateField />
            </Columns>
        </asp:GridView>
        <asp:Literal ID="ltSysMsg" runat="server" />
    </form>
</body>
</html>
