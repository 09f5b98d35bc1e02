<%@ WebService Language="vb" CodeBehind="CRM-Country-State.asmx.vb" Class="BelroLor.country_state_service" %>
