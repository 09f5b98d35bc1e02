<%@ WebService Language="vb" CodeBehind="HDKeys.asmx.vb" Class="BelroLor.HDKeys" %>
