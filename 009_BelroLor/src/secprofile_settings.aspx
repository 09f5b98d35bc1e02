<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="secprofile_settings.aspx.vb" Inherits="BelroLor.secprofile_settings" %>
<%-- The rights of a security profile (?spid=N): one yes/no pair per right (radio0..6); Save posts them
     with spid and the page reloads with what was stored. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Security profile settings</title>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" name="spid" value="<%= strSecProfileID %>" />
        <div class="panel">
            <p class="headingText">Security profile settings</p>
            <table class="table">
                <tr><th></th><th>Yes</th><th>No</th></tr>
                <%= strClientBlock1 %>
            </table>
            <input type="button" class="btn btn-primary" value="Save" onclick="document.Form1.submit();" />
        </div>
    </form>
</body>
</html>
