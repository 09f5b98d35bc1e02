<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="kb_getattachment.aspx.vb" Inherits="VersaKB.kb_getattachment" EnableViewState="false" %>
