<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="kb_getattachment.aspx.vb" Inherits="BelroLor.kb_getattachment" EnableViewState="false" %>
