<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="../../versaCaptcha/Captcha.ascx.vb" Inherits="versaCaptcha.Captcha" %>
