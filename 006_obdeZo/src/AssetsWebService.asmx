<%@ WebService Language="vb" CodeBehind="AssetsWebService.asmx.vb" Class="obdeZo.AssetsWebService" %>
