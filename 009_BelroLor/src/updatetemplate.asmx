<%@ WebService Language="vb" CodeBehind="updatetemplate.asmx.vb" Class="BelroLor.updatetemplate" %>
