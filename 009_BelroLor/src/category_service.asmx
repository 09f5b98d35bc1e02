<%@ WebService Language="vb" CodeBehind="category_service.asmx.vb" Class="BelroLor.category_service" %>
