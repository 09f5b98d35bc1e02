<%@ WebService Language="vb" CodeBehind="knowledgebase1.asmx.vb" Class="BelroLor.knowledgebase1" %>
