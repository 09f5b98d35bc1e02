<%@ WebService Language="vb" CodeBehind="service.asmx.vb" Class="obdeZo.IxvadorAssets" %>
