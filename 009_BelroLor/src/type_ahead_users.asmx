<%@ WebService Language="vb" CodeBehind="type_ahead_users.asmx.vb" Class="BelroLor.type_ahead_users" %>
