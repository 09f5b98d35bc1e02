<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crmsystemlabelsmain.aspx.vb" Inherits="BelroLor.CRMSystemLabelsMain" %>
<%-- The CRM's system labels: their list (crmsystemlabels_list.aspx), where each custom label is edited in place. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>CRM system labels</title>
</head>
<body>
    <form id="Form1" runat="server">
        <p class="headingText">CRM system labels</p>
        <iframe name="frmList" class="mainframe" src="crmsystemlabels_list.aspx"></iframe>
        <input type="button" class="btn" value="Refresh" onclick="frames['frmList'].location.reload();" />
    </form>
</body>
</html>
