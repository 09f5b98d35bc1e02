<%@ WebService Language="vb" CodeBehind="ixvadorAssets_service.asmx.vb" Class="BelroLor.ixvadorAssets_service" %>
