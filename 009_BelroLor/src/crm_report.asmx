<%@ WebService Language="vb" CodeBehind="crm_report.asmx.vb" Class="BelroLor.crm_report" %>
