<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="RDPConnection.aspx.vb" Inherits="BelroLor.RDPConnection" %>
<%-- Remote Desktop to a PC (module 5; the PC controls' Remote Desktop button): ?computername=NAME answers with a
     .rdp connection file for it. --%>
