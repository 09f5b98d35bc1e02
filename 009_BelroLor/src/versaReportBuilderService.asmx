<%@ WebService Language="vb" CodeBehind="versaReportBuilderService.asmx.vb" Class="BelroLor.versaReportBuilderService" %>
