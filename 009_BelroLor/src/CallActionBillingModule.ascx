<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="CallActionBillingModule.ascx.vb" Inherits="BelroLor.CallActionBillingModule" %>
<%-- A task's billing with its call's keys: the time added now, the time so far (read only), the estimate,
     transactions, charge, quote, reference and notes, and whom it is billed to. The added time is put on top of
     the time so far when saved (or replaces it, ticked). --%>
<div class="billing">
    <table class="form">
        <tr><td><asp:Label ID="lblCustLabel1" runat="server" /> <asp:Label ID="lblKey1" runat="server" /></td>
            <td>Add <input type="text" id="txtHour1" runat="server" size="3" />:<input type="text" id="txtMin1" runat="server" size="2" />:<input type="text" id="txtSec1" runat="server" size="2" /></td></tr>
        <tr><td><asp:Label ID="lblCustLabel2" runat="server" /> <asp:Label ID="lblKey2" runat="server" /></td>
            <td>So far <input type="text" id="txtHour2" runat="server" size="3" />:<input type="text" id="txtMin2" runat="server" size="2" />:<input type="text" id="txtSec2" runat="server" size="2" />
                <input type="checkbox" id="cboxSetAsCumulative" runat="server" /> the added time is the total</td></tr>
        <tr><td><asp:Label ID="lblCustLabel3" runat="server" /> <asp:Label ID="lblKey3" runat="server" /></td>
            <td>Estimate <input type="text" id="txtHour4" runat="server" size="3" />:<input type="text" id="txtMin4" runat="server" size="2" />:<input type="text" id="txtSec4" runat="server" size="2" />
                <input type="button" id="btnApplyAuditCumulative" runat="server" value="Apply logged time" /></td></tr>
        <tr><td>Transactions</td><td><input type="text" id="txtNumTransactions" runat="server" size="4" /></td></tr>
        <tr><td>Charge</td><td><input type="text" id="txtCharge" runat="server" size="8" />
            <input type="button" id="btnSetAsCharge" runat="server" value="Set as charge" /></td></tr>
        <tr><td>Quote</td><td><input type="text" id="txtQuote" runat="server" size="8" /></td></tr>
        <tr><td>Reference</td><td><input type="text" id="txtRefNum" runat="server" /></td></tr>
        <tr><td>Bill to</td><td><select id="lstCompany" runat="server"></select> <input type="checkbox" id="cboxBill" runat="server" /> billable</td></tr>
        <tr><td>Notes</td><td><textarea id="txtNotes" runat="server" rows="3" cols="60"></textarea></td></tr>
    </table>
</div>
