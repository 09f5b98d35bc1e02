<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="../ReportingDashboardChart.ascx.vb" Inherits="BelroLor.ReportingDashboardChart" %>
<%-- One report tile of the versaBoard: the control renders the report's heading and description and a frame of
     reporting_dashboard.aspx drawing it for the board's dates and chart options. --%>
