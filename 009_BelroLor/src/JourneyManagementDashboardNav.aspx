<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="JourneyManagement.vb" Inherits="BelroLor.JourneyManagementDashboardNav" %>
<%-- The journey dashboard's navigation (main.aspx's My Home when the My Home Navigation setting names it): the
     journey pages down the side, the chosen one in the frame beside them (the current journeys first). --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <title>Journey Management</title>
    <link href="css/belrolor.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript">
        function cmdJourneyNav(strURL) {
            document.getElementById("ifmJourney").src = strURL;
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <table style="width:100%; height:100%">
            <tr>
                <td style="width:180px; vertical-align:top">
                    <p class="headingText">Journeys</p>
                    <ul id="ulJourneyNav">
                        <li><a href="javascript:cmdJourneyNav('JourneyManagementRecords.aspx');">Current Journeys</a></li>
                        <li><a href="javascript:void(window.open('JourneyManagementRecord.aspx'));">New Journey</a></li>
                        <li><a href="javascript:cmdJourneyNav('JourneyManagementSearch.aspx');">Search Journeys</a></li>
                    </ul>
                </td>
                <td style="vertical-align:top">
                    <iframe id="ifmJourney" name="ifmJourney" src="JourneyManagementRecords.aspx" style="width:100%; height:600px; border:0"></iframe>
                </td>
            </tr>
        </table>
    </form>
</body>
</html>
