<%@ WebService Language="vb" CodeBehind="address_service.asmx.vb" Class="BelroLor.address_service" %>
