<%@ Control Language="vb" AutoEventWireup="false" Inherits="AlreRen.versaMenuDN2.versaMenuControl" %>
<asp:Literal ID="menu1" runat="server" />
