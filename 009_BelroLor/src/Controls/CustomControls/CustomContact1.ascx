<%@ Control Language="vb" AutoEventWireup="false" Inherits="jalleVan.CustomContact1" %>
<%-- 007 jalleVan's custom fields of a contact tab (manage-custom-tab), built into this table. --%>
<table id="tblCustomContact1" runat="server" class="form-table"></table>
