<%@ WebService Language="vb" CodeBehind="problemtemplate.asmx.vb" Class="BelroLor.problemtemplate" %>
