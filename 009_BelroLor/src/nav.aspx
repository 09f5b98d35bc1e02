<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="nav.aspx.vb" Inherits="BelroLor.timesheet_nav" %>
<%-- The timesheets' navigation (module 16): the user's week timesheet in the frame beside it. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Timesheets</title>
    <script type="text/javascript">
        function cmdTimesheetNav(strURL) {
            document.getElementById("ifmTimesheet").src = strURL;
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <table style="width:100%">
            <tr>
                <td style="width:180px; vertical-align:top">
                    <p class="headingText">Timesheets</p>
                    <ul>
                        <li><a href="javascript:cmdTimesheetNav('timesheet.aspx');">My Timesheet</a></li>
                    </ul>
                </td>
                <td style="vertical-align:top">
                    <iframe id="ifmTimesheet" name="ifmTimesheet" src="timesheet.aspx" style="width:100%; height:600px; border:0"></iframe>
                </td>
            </tr>
        </table>
    </form>
</body>
</html>
