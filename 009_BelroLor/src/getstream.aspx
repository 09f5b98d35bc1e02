<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="getreport.aspx.vb" Inherits="BelroLor.getstream" %>
<%-- A stored file of a record's update shown in place (?recordtypeid&actioncount&seqnum): an image or a generated
     report an update's text links to; its bytes with the MIME type tbl_FileTypes gives its extension. --%>