<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="getcrmattachment.aspx.vb" Inherits="BelroLor.getcrmattachment" %>
<%-- A CRM correspondence's attachment (?CorrespondenceID or ?updateGuid, and ?SeqNum; linked from view.aspx and
     CorrespondenceAttachments): its bytes with the type tbl_FileTypes gives its extension. --%>