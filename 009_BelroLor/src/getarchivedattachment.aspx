<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="getarchivedattachment.aspx.vb" Inherits="BelroLor.getarchivedattachment" %>
<%-- A file of an archived record (?recordtypeid&recordid&actioncount&seqnum, linked from viewArchivedCall/Task), read
     from its archive volume: its bytes with the type tbl_FileTypes gives its extension. --%>