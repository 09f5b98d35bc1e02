<%@ WebService Language="vb" CodeBehind="dashboardchart.asmx.vb" Class="BelroLor.dashboardchart" %>
