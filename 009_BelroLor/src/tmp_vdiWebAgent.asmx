<%@ WebService Language="vb" CodeBehind="tmp_vdiWebAgent.asmx.vb" Class="BelroLor.ChartData" %>
