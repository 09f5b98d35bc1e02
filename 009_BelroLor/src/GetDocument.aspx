<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="GetDocument.aspx.vb" Inherits="BelroLor.GetDocument" %>
<%-- Streams a file of the document library (?documentid=N) with its type from tbl_FileTypes. --%>
