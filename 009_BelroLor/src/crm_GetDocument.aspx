<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crm_GetDocument.aspx.vb" Inherits="BelroLor.crm_GetDocument" %>
<%-- Streams a CRM document (?documentid=N) with its type from tbl_FileTypes. --%>
