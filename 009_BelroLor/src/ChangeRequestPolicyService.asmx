<%@ WebService Language="vb" CodeBehind="ChangeRequestPolicyService.asmx_VB.vb" Class="BelroLor.ChangeRequestPolicyService" %>
