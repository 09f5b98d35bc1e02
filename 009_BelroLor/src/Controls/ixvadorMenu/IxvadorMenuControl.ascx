<%@ Control Language="vb" AutoEventWireup="false" Inherits="AlreRen.versaMenuDN2.versaMenuControl" %>
<%-- The ixvador menu of the CRM pages is 004's versaMenuControl (BelroLor.vbproj: ixvadorMenuControl = AlreRen.versaMenuDN2.versaMenuControl). --%>
<asp:Literal ID="menu1" runat="server" />
