<%@ WebService Language="vb" CodeBehind="gotoproblem.asmx.vb" Class="BelroLor.gotoproblem" %>
