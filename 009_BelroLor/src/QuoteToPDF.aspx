<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="QuoteToPDF.aspx.vb" Inherits="BelroLor.QuoteToPDF" %><form id="form1" runat="server"></form>
