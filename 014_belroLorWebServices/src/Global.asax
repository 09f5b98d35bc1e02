<%@ Application Codebehind="Global.asax.cs" Inherits="belroLorWebServices.Global" Language="C#" %>
