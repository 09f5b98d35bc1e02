<%@ WebService Language="vb" CodeBehind="calltemplate.asmx.vb" Class="BelroLor.calltemplate" %>
