<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="getcrmstream.aspx.vb" Inherits="BelroLor.getcrmstream" %>
<%-- A CRM correspondence's attachment streamed (?CorrespondenceID or ?updateGuid, and ?SeqNum), typed by its
     extension. --%>