<%@ WebHandler Language="VB" CodeBehind="ixvadorQuoteImageHandler.ashx.vb" Class="BelroLor.ixvadorQuoteImageHandler" %>
