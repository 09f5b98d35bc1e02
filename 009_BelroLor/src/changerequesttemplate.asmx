<%@ WebService Language="vb" CodeBehind="changerequesttemplate.asmx.vb" Class="BelroLor.changerequesttemplate" %>
