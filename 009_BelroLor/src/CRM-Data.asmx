<%@ WebService Language="vb" CodeBehind="CRM-Data.asmx.vb" Class="BelroLor.contact_service" %>
