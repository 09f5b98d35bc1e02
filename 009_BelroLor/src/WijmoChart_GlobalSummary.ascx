<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="WijmoChart_GlobalSummary.ascx.vb" Inherits="BelroLor.WijmoChart_GlobalSummary" %>
<%-- The global summary chart: drawn in the browser from the summary counters (dashboard.js). --%>
<div class="dashChart" id="divGlobalSummaryChart"></div>
