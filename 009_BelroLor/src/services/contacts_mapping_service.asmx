<%@ WebService Language="vb" CodeBehind="../contacts_mapping_service.asmx.vb" Class="BelroLor.contacts_mapping_service" %>
