<%@ WebService Language="vb" CodeBehind="Report1.asmx.vb" Class="BelroLor.Report1" %>
