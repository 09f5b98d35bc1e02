<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="DrawGraph.aspx.vb" Inherits="BelroLor.DrawGraph" ContentType="image/gif" %>
<%-- A pie chart of ?Values ("name-value,name-value") as a GIF. --%>
