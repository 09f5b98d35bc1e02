<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ContractDocumentView.aspx.vb" Inherits="BelroLor.ContractDocumentView" %><form id="Form1" runat="server"></form>
