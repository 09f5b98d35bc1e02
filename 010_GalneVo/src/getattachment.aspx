<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="getattachment.aspx.vb" Inherits="GalneVo.getattachment" %>
