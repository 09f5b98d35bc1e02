<%@ WebService Language="vb" CodeBehind="survey_service.asmx.vb" Class="BelroLor.survey_service" %>
