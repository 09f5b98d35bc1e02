<%@ WebService Language="vb" CodeBehind="Replication_Service.asmx.vb" Class="BelroLor.ReplicationService" %>
