<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="JourneyManagementTrip_Duress.aspx.vb" Inherits="BelroLor.JourneyManagementTrip_Duress" %>
<%-- Records a trip of a journey in duress: OK posts the comments, the trip's task is marked in duress, the
     journey's call gets a "Trip Duress Recorded" entry to be mailed, and the window closes. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <title>Trip Duress</title>
    <link href="css/belrolor.css" rel="stylesheet" type="text/css" />
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnTripID" runat="server" />
        <p class="systemtext">Duress comments</p>
        <textarea id="txtDuressComments" runat="server" rows="6" cols="50"></textarea>
        <p>
            <input type="button" id="btnOK" runat="server" value="OK" onclick="document.Form1.submit();" />
            <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" />
        </p>
    </form>
</body>
</html>
