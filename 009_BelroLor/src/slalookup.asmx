<%@ WebService Language="vb" CodeBehind="slalookup.asmx.vb" Class="BelroLor.slalookup" %>
