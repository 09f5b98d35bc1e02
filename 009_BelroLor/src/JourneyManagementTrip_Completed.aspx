<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="JourneyManagementTrip_Completed.aspx.vb" Inherits="BelroLor.JourneyManagementTrip_Completed" %>
<%-- Confirms that a trip of a journey is completed: OK posts the form, the trip's task is marked completed (the
     journey closes with its last trip) and the window closes. --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <title>Trip Completed</title>
    <link href="css/belrolor.css" rel="stylesheet" type="text/css" />
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnTripID" runat="server" />
        <p class="systemtext">Mark this trip as completed?</p>
        <input type="button" id="btnOK" runat="server" value="OK" onclick="document.Form1.submit();" />
        <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" />
    </form>
</body>
</html>
