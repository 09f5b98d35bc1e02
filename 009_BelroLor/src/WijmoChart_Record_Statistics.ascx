<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="WijmoChart_Record_Statistics.ascx.vb" Inherits="BelroLor.WijmoChart_Record_Statistics" %>
<%-- The record statistics chart: drawn in the browser from dashboardchart.asmx RecordStatistics. --%>
<div class="dashChart" id="divRecordStatisticsChart"></div>
