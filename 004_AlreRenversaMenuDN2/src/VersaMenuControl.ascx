<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="versaMenuControl.ascx.vb" Inherits="AlreRen.versaMenuDN2.versaMenuControl" %>
<asp:Literal ID="menu1" runat="server" />
