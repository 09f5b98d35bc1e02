<%@ WebService Language="vb" CodeBehind="SpellCheckService.asmx.vb" Class="BelroLor.SpellCheckService" %>
