<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crmsecprofile_settings.aspx.vb" Inherits="BelroLor.CRMSecProfile_Settings" %>
<%-- The rights of one CRM security profile (?spid, administrators only): a Yes/No radio pair radio0..radio9 each;
     Save posts them with spid. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Security profile rights</title>
    <script type="text/javascript">
        function cmdSave() { if (document.Form1.spid.value != "0") document.Form1.submit(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" name="spid" value="<%# strSecProfileID %>" />
        <table class="table">
            <tr><th>Right</th><th>Yes</th><th>No</th></tr>
            <%# strClientBlock1 %>
        </table>
        <input type="button" class="btn" value="Save" onclick="cmdSave();" />
    </form>
</body>
</html>
