<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="getjsfile.aspx.vb" Inherits="BelroLor.getjsfile" %>
<%-- A script of scripts/ (?jstype=1 versaContextMenu.min.js, 2 versaGrid.min.js, 3 virtualTour.min.js) with its
     [SYSLABELn] and status placeholders filled, served as text/javascript; the code ends the response first. --%>
<form id="form1" runat="server"></form>
