<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="getvcal.aspx.vb" Inherits="BelroLor.getvcal" %>
