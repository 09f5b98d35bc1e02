<%@ WebService Language="vb" CodeBehind="CRM-Function.asmx.vb" Class="BelroLor.function_service" %>
