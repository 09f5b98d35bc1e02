<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="getimagestream.aspx.vb" Inherits="BelroLor.getimagestream" %>
<%-- Streams a picture of the image library (?ImageID=N[&iWidth=W], scaled down to W). --%>
