<%@ WebService Language="vb" CodeBehind="../mapping_service.asmx.vb" Class="BelroLor.assets_mapping_service" %>
