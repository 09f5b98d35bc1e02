<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="buttontile.ascx.vb" Inherits="BelroLor.buttontile" %>
<%-- A home tile: its text, image and colour, the script its click runs and, for a CounterQuery (MYNEWCALLS,
     MYCURRENTCALLS, MYOVERDUECALLS ... or a query of its own), the count of the signed-in user's calls. --%>
<div id="btnTitle" runat="server" class="buttontile"></div>
