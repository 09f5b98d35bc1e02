<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="getstyle.aspx.vb" Inherits="BelroLor.getstyle" %>
<%-- A style sheet (?cssname=file in ~/css, or the user's theme's copy of it; ?csstype=osstyle|menu|... in the
     application theme's folder), served as text/css; the code ends the response before this markup. --%>
<form id="form1" runat="server"></form>
