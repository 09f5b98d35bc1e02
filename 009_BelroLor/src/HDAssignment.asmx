<%@ WebService Language="vb" CodeBehind="HDAssignment.asmx.vb" Class="BelroLor.HDAssignment" %>
