<%@ WebService Language="vb" CodeBehind="type_ahead_contacts.asmx.vb" Class="BelroLor.type_ahead_contacts" %>
