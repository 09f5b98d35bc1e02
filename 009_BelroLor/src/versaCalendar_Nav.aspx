<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="versaCalendar_Nav.aspx.vb" Inherits="BelroLor.versaCalendar_Nav" %>
<%-- My Calendar's navigation (the main frame's list, My Calendar): the calendar of the user's calls and tasks in
     the frame beside it; This Month shows the current month again. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - My Calendar</title>
    <script type="text/javascript">
        function cmdCalendarNav() {
            document.getElementById("ifmCalendar").src = "versaCalendar.aspx";
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="radViewType" runat="server" value="3" />
        <input type="hidden" id="hdnDateField" runat="server" value="DueDate" />
        <input type="hidden" id="hdnCurrentDate" runat="server" />
        <input type="hidden" id="hdnStartDate" runat="server" />
        <input type="hidden" id="hdnEndDate" runat="server" />
        <input type="hidden" id="hdnDir" runat="server" value="0" />
        <input type="hidden" id="hdnDMode" runat="server" value="1" />
        <input type="hidden" id="hdnVMode" runat="server" value="3" />
        <table style="width:100%">
            <tr>
                <td style="width:180px; vertical-align:top">
                    <p class="headingText">My Calendar</p>
                    <ul>
                        <li><a href="javascript:cmdCalendarNav();">This Month</a></li>
                    </ul>
                </td>
                <td style="vertical-align:top">
                    <iframe id="ifmCalendar" name="ifmCalendar" src="versaCalendar.aspx" style="width:100%; height:600px; border:0"></iframe>
                </td>
            </tr>
        </table>
    </form>
</body>
</html>
