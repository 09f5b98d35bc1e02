<%@ WebService Language="vb" CodeBehind="FormServices.asmx.vb" Class="BelroLor.FormServices" %>
