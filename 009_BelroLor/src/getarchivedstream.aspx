<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="getarchivedstream.aspx.vb" Inherits="BelroLor.getarchivedstream" %>
<%-- A file shown in the text of an archived record (getstream.aspx links rewritten by viewArchivedCall/Task to
     ?recordid&recordtypeid&actioncount&seqnum), read from its archive volume. --%>