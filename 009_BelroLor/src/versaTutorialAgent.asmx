<%@ WebService Language="vb" CodeBehind="versaTutorialAgent.asmx.vb" Class="BelroLor.versaTutorial" %>
