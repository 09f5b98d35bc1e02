<%@ WebService Language="vb" CodeBehind="gotocall.asmx.vb" Class="BelroLor.GotoCall" %>
