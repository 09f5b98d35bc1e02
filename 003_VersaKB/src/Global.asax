<%@ Application Codebehind="global.asax.vb" Inherits="VersaKB.Global" Language="vb" %>
