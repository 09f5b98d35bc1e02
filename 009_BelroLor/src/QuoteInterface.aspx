<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="QuoteInterface.aspx.vb" Inherits="BelroLor.QuoteInterface" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Quote</title>
    <script type="text/javascript">
        // A contact's quote: header, status, currency, the from (sender) and to (contact) addresses and the
        // print layout, with its items in QuoteItems below. "Use CRM address" and "Use default" copy the contact's
        // first address (hdn* fields) or the defaults (hdnDefault* fields) into the address boxes.
        function CmdCopy(strPrefix, strTo) {
            var f = document.Form1, names = ["AddressName", "Address", "Address2", "City", "Zip"];
            for (var i = 0; i < names.length; i++) {
                var src = f["hdn" + strPrefix + names[i]], dst = f["txt" + strTo + names[i]];
                if (src && dst) dst.value = src.value;
            }
        }
        function CmdUseCRM() { if (document.Form1.chkCRM.checked) { CmdCopy("", ""); document.Form1.txtCRMName.value = document.Form1.hdnCRMName.value; } }
        function CmdUseDefault() { if (document.Form1.chkDefault.checked) { CmdCopy("Default", "From"); document.Form1.txtFromName.value = document.Form1.hdnDefaultName.value; } }
        function CmdPrint() { window.open("QuoteSummary.aspx?quoteid=" + document.Form1.hdnQuoteID.value, "_blank", "width=900,height=700"); }
        function CmdClose() { window.close(); }
        function CmdSave(blnClose) { if (blnClose) document.Form1.hdnSaveClose.value = "True"; else document.Form1.hdnSave.value = "1"; document.Form1.submit(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server" enctype="multipart/form-data">
        <input type="hidden" id="hdnQuoteItemID" runat="server" />
        <input type="hidden" id="hdnQuoteID" runat="server" />
        <input type="hidden" id="hdnRemoveCheck" runat="server" />
        <input type="hidden" id="hdnShippingUpdate" runat="server" />
        <input type="hidden" id="hdnStateID" runat="server" />
        <input type="hidden" id="hdnReadonly" runat="server" />
        <input type="hidden" id="hdnSave" runat="server" />
        <input type="hidden" id="hdnParentID" runat="server" />
        <input type="hidden" id="hdnParentTypeID" runat="server" />
        <input type="hidden" id="hdnAddressNumber" runat="server" />
        <input type="hidden" id="hdnGroupOwnerIDList" runat="server" />
        <input type="hidden" id="hdnTabID" runat="server" />
        <input type="hidden" id="hdnSaveClose" runat="server" />
        <input type="hidden" id="hdnContactIDGUID" runat="server" />
        <input type="hidden" id="hdnDefaultOrganisationNumber" runat="server" />
        <input type="hidden" id="hdnDefaultPhone" runat="server" />
        <input type="hidden" id="hdnDefaultEmail" runat="server" />
        <input type="hidden" id="hdnDefaultCurrencyID" runat="server" />
        <input type="hidden" id="hdnDefaultValidFor" runat="server" />
        <input type="hidden" id="hdnAddressName" runat="server" />
        <input type="hidden" id="hdnCRMName" runat="server" />
        <input type="hidden" id="hdnAddressType" runat="server" />
        <input type="hidden" id="hdnAddress" runat="server" />
        <input type="hidden" id="hdnAddress2" runat="server" />
        <input type="hidden" id="hdnCity" runat="server" />
        <input type="hidden" id="hdnCountry" runat="server" />
        <input type="hidden" id="hdnState" runat="server" />
        <input type="hidden" id="hdnSetCountry" runat="server" />
        <input type="hidden" id="hdnSetState" runat="server" />
        <input type="hidden" id="hdnSetFromState" runat="server" />
        <input type="hidden" id="hdnZip" runat="server" />
        <input type="hidden" id="hdnStateName" runat="server" />
        <input type="hidden" id="hdnFromStateName" runat="server" />
        <input type="hidden" id="hdnDefaultAddressName" runat="server" />
        <input type="hidden" id="hdnDefaultName" runat="server" />
        <input type="hidden" id="hdnDefaultAddressType" runat="server" />
        <input type="hidden" id="hdnDefaultAddress" runat="server" />
        <input type="hidden" id="hdnDefaultAddress2" runat="server" />
        <input type="hidden" id="hdnDefaultCity" runat="server" />
        <input type="hidden" id="hdnDefaultCountry" runat="server" />
        <input type="hidden" id="hdnDefaultState" runat="server" />
        <input type="hidden" id="hdnDefaultZip" runat="server" />
        <asp:PlaceHolder ID="plc1" runat="server" />
        <p><input type="button" value="Save" onclick="CmdSave(false);" /> <input type="button" value="Save and close" onclick="CmdSave(true);" /> <input type="button" value="Print" onclick="CmdPrint();" /> <input type="button" value="Close" onclick="CmdClose();" /></p>
        <table>
            <tr><td>Name</td><td><asp:TextBox ID="txtName" runat="server" /></td><td>Status</td><td><asp:DropDownList ID="ddlStatus" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblSubTotal" runat="server" Text="Sub total" /></td><td><asp:TextBox ID="txtSubTotal" runat="server" ReadOnly="true" /></td>
                <td><asp:Label ID="lblTax" runat="server" Text="Tax" /></td><td><asp:TextBox ID="txtTax" runat="server" ReadOnly="true" /></td></tr>
            <tr><td><asp:Label ID="lblShipping" runat="server" Text="Shipping" /></td><td><input type="text" id="txtShipping" runat="server" /></td>
                <td><asp:Label ID="lblTotal" runat="server" Text="Total" /></td><td><asp:TextBox ID="txtTotal" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>Currency</td><td><asp:DropDownList ID="ddlCurrency" runat="server" /></td><td>Valid for (days)</td><td><input type="text" id="txtValidFor" runat="server" /></td></tr>
            <tr><td>Organisation no.</td><td><input type="text" id="txtOrganisationNumber" runat="server" /></td><td>Phone</td><td><input type="text" id="txtPhone" runat="server" /></td></tr>
            <tr><td>E-mail</td><td><input type="text" id="txtEmail" runat="server" /></td></tr>
        </table>
        <table>
            <tr><th colspan="2"><label><input type="checkbox" id="chkDefault" runat="server" onclick="CmdUseDefault();" /> <asp:Label ID="lblUseDefault" runat="server" Text="Use default" /></label></th>
                <th colspan="2"><label><input type="checkbox" id="chkCRM" runat="server" onclick="CmdUseCRM();" /> <asp:Label ID="lblUseCRM" runat="server" Text="Use CRM address" /></label></th></tr>
            <tr><td><asp:Label ID="lblFromAddressName" runat="server" Text="Address name" /></td><td><asp:TextBox ID="txtFromAddressName" runat="server" /></td><td><asp:Label ID="lblAddressName" runat="server" Text="Address name" /></td><td><asp:TextBox ID="txtAddressName" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblFromName" runat="server" Text="Name" /></td><td><asp:TextBox ID="txtFromName" runat="server" /></td><td><asp:Label ID="lblCRMName" runat="server" Text="Name" /></td><td><asp:TextBox ID="txtCRMName" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblFromAddressType" runat="server" Text="Type" /></td><td><asp:DropDownList ID="ddlFromAddressType" runat="server" /></td><td><asp:Label ID="lblAddressType" runat="server" Text="Type" /></td><td><asp:DropDownList ID="ddlAddressType" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblFromAddress" runat="server" Text="Address" /></td><td><asp:TextBox ID="txtFromAddress" runat="server" /></td><td><asp:Label ID="lblAddress" runat="server" Text="Address" /></td><td><asp:TextBox ID="txtAddress" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblFromAddress2" runat="server" Text="" /></td><td><asp:TextBox ID="txtFromAddress2" runat="server" /></td><td><asp:Label ID="lblAddress2" runat="server" Text="" /></td><td><asp:TextBox ID="txtAddress2" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblFromCity" runat="server" Text="City" /></td><td><asp:TextBox ID="txtFromCity" runat="server" /></td><td><asp:Label ID="lblCity" runat="server" Text="City" /></td><td><asp:TextBox ID="txtCity" runat="server" /></td></tr>
            <tr><td><asp:Label ID="lblFromCountry" runat="server" Text="Country" /></td><td><select id="selFromCountries" runat="server"></select></td><td><asp:Label ID="lblCountry" runat="server" Text="Country" /></td><td><select id="selCountries" runat="server"></select></td></tr>
            <tr><td><asp:Label ID="lblFromState" runat="server" Text="State" /></td><td><select id="selFromStates" runat="server"></select></td><td><asp:Label ID="lblState" runat="server" Text="State" /></td><td><select id="selStates" runat="server"></select></td></tr>
            <tr><td><asp:Label ID="lblFromZip" runat="server" Text="Post code" /></td><td><asp:TextBox ID="txtFromZip" runat="server" /></td><td><asp:Label ID="lblZip" runat="server" Text="Post code" /></td><td><asp:TextBox ID="txtZip" runat="server" /></td></tr>
        </table>
        <p>
            <label><input type="checkbox" id="chkCustomiseHeader" runat="server" /> Own header image</label> <input type="file" id="txtHeaderFileName" runat="server" /> <span id="lblHeaderFileName" runat="server"></span><br />
            <label><input type="checkbox" id="chkCustomiseFooter" runat="server" /> Own footer image</label> <input type="file" id="txtFooterFileName" runat="server" /> <span id="lblFooterFileName" runat="server"></span><br />
            <label><input type="checkbox" id="chkHideAddress" runat="server" /> Hide the address</label>
            <label><input type="checkbox" id="chkConvertInvoice" runat="server" /> Invoice</label>
            <label><input type="checkbox" id="chkDefaultAddFields" runat="server" /> Default fields</label>
            <label><input type="checkbox" id="chkEnableFooterText" runat="server" /> Footer text</label><br />
            <asp:TextBox ID="txtAddFooterText" runat="server" TextMode="MultiLine" Rows="3" Columns="60" />
        </p>
        <iframe src="QuoteItems.aspx?quoteID=<%= hdnQuoteID.Value %>&amp;ContactIDGUID=<%= hdnContactIDGUID.Value %>" width="100%" height="250"></iframe>
    </form>
</body>
</html>
