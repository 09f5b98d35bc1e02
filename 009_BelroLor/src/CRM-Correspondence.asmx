<%@ WebService Language="vb" CodeBehind="CRM-Correspondence.asmx.vb" Class="BelroLor.correspondence_service" %>
