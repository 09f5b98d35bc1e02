<%@ Application Codebehind="Global.asax.vb" Inherits="BelroLor.MvcApplication" Language="VB" %>
