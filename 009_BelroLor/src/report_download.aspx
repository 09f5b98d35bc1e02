<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="report_download.aspx.vb" Inherits="BelroLor.report_download" %>
<%-- Posted HTML (Extension pdf|doc|xls, FileName, HtmlContent) given back as a PDF, Word or Excel file. --%>
