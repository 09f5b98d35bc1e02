<%@ WebService Language="vb" CodeBehind="user_service.asmx.vb" Class="BelroLor.user_service" %>
