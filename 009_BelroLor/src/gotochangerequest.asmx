<%@ WebService Language="vb" CodeBehind="gotochangerequest.asmx.vb" Class="BelroLor.gotochangerequest" %>
