<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="callbilling.ascx.vb" Inherits="BelroLor.ArchivedCallBilling" %>
<%-- An archived call's billing, read only (viewArchivedCall.aspx sets CallID and the archive's connection). --%>
<div class="billing">
    <table class="form">
        <tr><td>Estimate</td><td><%# Estimate %></td><td>Time</td><td><%# Cumulative %></td><td>Logged on updates</td><td><%# CumulativeAudit %></td></tr>
        <tr><td>Charge</td><td><%# Format(oBillingDetails.Charge, "##,##0.00") %> <%# ChargeType %></td><td>Quote</td><td><%# Format(oBillingDetails.Quote, "##,##0.00") %></td>
            <td>Transactions</td><td><%# oBillingDetails.NumTransactions %></td></tr>
        <tr><td>Reference</td><td><%# Server.HtmlEncode(oBillingDetails.RefNum & "") %></td><td>Billed to</td><td colspan="3"><%# Server.HtmlEncode(oBillingDetails.ChargeCompany & "") %></td></tr>
        <tr><td>Notes</td><td colspan="5"><%# Server.HtmlEncode(oBillingDetails.Notes & "") %></td></tr>
    </table>
</div>
