<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="QuoteSummary.aspx.vb" Inherits="BelroLor.QuoteSummary" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Quote</title>
    <script type="text/javascript">
        // The printable quote. "PDF" posts the quote's HTML (HtmlDoc) with its QuoteID to QuoteToPDF, which
        // sends it back as a PDF (RenderTypeID -1 shown in the browser, else downloaded). The header and
        // footer images come from ixvadorQuoteImageHandler.ashx when the quote's layout enables them.
        function CmdExport(intRenderTypeID) {
            var f = document.createElement("form");
            f.method = "post"; f.action = "QuoteToPDF.aspx"; f.target = "_blank";
            var fields = { QuoteID: document.form1.hdnQuoteId.value, RenderTypeID: intRenderTypeID, HtmlDoc: "<html><body>" + document.getElementById("divQuote").innerHTML + "</body></html>" };
            for (var k in fields) { var i = document.createElement("input"); i.type = "hidden"; i.name = k; i.value = fields[k]; f.appendChild(i); }
            document.body.appendChild(f); f.submit(); document.body.removeChild(f);
            return false;
        }
        window.onload = function () {
            var f = document.form1, q = f.hdnQuoteId.value;
            if (f.hdnHeaderImageStatus.value == "enabled" || f.hdnSetDefaultHeaderImage.value == "true")
                document.getElementById("imgHeader").src = "ixvadorQuoteImageHandler.ashx?TypeID=" + (f.hdnHeaderImageStatus.value == "enabled" ? 3 : 1) + "&QuoteID=" + (f.hdnHeaderImageStatus.value == "enabled" ? q : 0);
            if (f.hdnFooterImageStatus.value == "enabled" || f.hdnSetDefaultFooterImage.value == "true")
                document.getElementById("imgFooter").src = "ixvadorQuoteImageHandler.ashx?TypeID=" + (f.hdnFooterImageStatus.value == "enabled" ? 4 : 2) + "&QuoteID=" + (f.hdnFooterImageStatus.value == "enabled" ? q : 0);
            if (f.hdnHideAddress.value == "enabled") document.getElementById("tblAddress").style.display = "none";
            if (f.hdnFooterStatus.value != "enabled") document.getElementById("divFooter").style.display = "none";
        };
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnQuoteId" runat="server" />
        <input type="hidden" id="hdnFooterStatus" runat="server" />
        <input type="hidden" id="hdnHideAddress" runat="server" />
        <input type="hidden" id="hdnConvertToInvoice" runat="server" />
        <input type="hidden" id="hdnHeaderImageStatus" runat="server" />
        <input type="hidden" id="hdnSetDefaultHeaderImage" runat="server" />
        <input type="hidden" id="hdnFooterImageStatus" runat="server" />
        <input type="hidden" id="hdnSetDefaultFooterImage" runat="server" />
        <input type="hidden" id="hdnQuoteItemRowCheck" runat="server" />
        <asp:Label ID="lblErrorMsg" runat="server" />
        <p><asp:Button ID="btnExport" runat="server" Text="PDF" OnClientClick="return CmdExport(-1);" /></p>
        <div id="divQuote">
            <img id="imgHeader" src="images/spacer.gif" alt="" />
            <h2><span class="quoteTitle">Quote</span> <asp:Literal ID="SetQuoteID" runat="server" /></h2>
            <p>Date: <asp:Literal ID="SetCurrentDate" runat="server" /> &nbsp; Currency: <asp:Literal ID="SetCurrency" runat="server" /> &nbsp; Valid for: <asp:Literal ID="SetValidFor" runat="server" /> days</p>
            <p>Organisation no.: <asp:Literal ID="SetOrganisationNumber" runat="server" /> &nbsp; Phone: <asp:Literal ID="SetPhone" runat="server" /> &nbsp; E-mail: <asp:Literal ID="SetEmail" runat="server" /></p>
            <table id="tblAddress"><tr>
                <td>From<br /><asp:Literal ID="SetFromAddressName" runat="server" /><br /><asp:Literal ID="SetFromName" runat="server" /><br /><asp:Literal ID="SetFromAddress" runat="server" /><br /><asp:Literal ID="SetFromAddress2" runat="server" /><br /><asp:Literal ID="SetFromCity" runat="server" /> <asp:Literal ID="SetFromState" runat="server" /> <asp:Literal ID="SetFromZip" runat="server" /><br /><asp:Literal ID="SetFromCountry" runat="server" /></td>
                <td>To<br /><asp:Literal ID="SetAddressName" runat="server" /><br /><asp:Literal ID="SetName" runat="server" /><br /><asp:Literal ID="SetAddress" runat="server" /><br /><asp:Literal ID="SetAddress2" runat="server" /><br /><asp:Literal ID="SetCity" runat="server" /> <asp:Literal ID="SetState" runat="server" /> <asp:Literal ID="SetZip" runat="server" /><br /><asp:Literal ID="SetCountry" runat="server" /></td>
            </tr></table>
            <asp:GridView ID="gvQuoteItems" runat="server" AutoGenerateColumns="false" GridLines="None">
                <Columns>
                    <asp:BoundField DataField="Quantity" HeaderText="Qty" />
                    <asp:BoundField DataField="Code" HeaderText="Code" />
                    <asp:BoundField DataField="Description" HeaderText="Description" />
                    <asp:BoundField DataField="UnitPrice" HeaderText="Unit price" DataFormatString="{0:N2}" />
                    <asp:BoundField DataField="TaxRate" HeaderText="Tax %" />
                    <asp:BoundField DataField="LineTotal" HeaderText="Total" DataFormatString="{0:N2}" />
                </Columns>
            </asp:GridView>
            <p>Sub total: <asp:Literal ID="SetSubTotal" runat="server" /><br />Tax: <asp:Literal ID="SetTax" runat="server" /><br />Shipping: <asp:Literal ID="SetShipping" runat="server" /><br /><b>Total: <asp:Literal ID="SetTotal" runat="server" /></b></p>
            <div id="divFooter"><asp:Literal ID="SetFooter" runat="server" /></div>
            <img id="imgFooter" src="images/spacer.gif" alt="" />
        </div>
    </form>
</body>
</html>
