<%@ WebService Language="vb" CodeBehind="datetools.vb" Class="BelroLor.datetools" %>
