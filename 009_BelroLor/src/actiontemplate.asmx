<%@ WebService Language="vb" CodeBehind="actiontemplate.asmx.vb" Class="BelroLor.actiontemplate" %>
