<%@ WebService Language="VB" Class="PatchService.PatchWebService" %>
