<%@ WebService Language="vb" CodeBehind="ixvadorSheetWebService.asmx.vb" Class="BelroLor.ixvadorSheetWebService" %>
