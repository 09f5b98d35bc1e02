<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="timesheet_assignment.aspx.vb" Inherits="BelroLor.timesheet_assignment" %>
<%-- The users a record's time is kept by (module 16; ?recordid&recordtypeid): Add / Remove move users between the
     lists, OK posts the chosen users' IDs in hdnNewList (tbl_TimesheetUsers) and the window closes. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Timesheet Assignment</title>
    <script type="text/javascript">

        function cmdMove(strFrom, strTo) {
            var lstFrom = document.getElementById(strFrom), lstTo = document.getElementById(strTo);
            for (var i = lstFrom.options.length - 1; i >= 0; i--) {
                if (lstFrom.options[i].selected) {
                    var opt = lstFrom.options[i];
                    lstFrom.remove(i);
                    opt.selected = false;
                    lstTo.add(opt);
                }
            }
        }

        function cmdOK() {
            var f = document.form1, ids = [];
            for (var i = 0; i < f.lstCurrentUsers.options.length; i++) ids.push(f.lstCurrentUsers.options[i].value);
            f.hdnNewList.value = ids.join(",");
            f.submit();
        }

        // The users already assigned are not offered again.
        function init() {
            var f = document.form1, aryCurrent = ("," + f.hdnCurrentList.value + ",");
            for (var i = f.lstAvailableUsers.options.length - 1; i >= 0; i--) {
                if (aryCurrent.indexOf("," + f.lstAvailableUsers.options[i].value + ",") >= 0) f.lstAvailableUsers.remove(i);
            }
        }

    </script>
</head>
<body onload="init();">
    <form id="form1" runat="server">
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <input type="hidden" id="hdnNewList" runat="server" />
        <input type="hidden" id="hdnCurrentList" runat="server" />
        <asp:SqlDataSource ID="dsUsers" runat="server" ConnectionString="<%$ ConnectionStrings:SqlServerConnectionString %>"
            SelectCommand="SELECT UserID, FirstName + ' ' + LastName As FullName FROM tbl_Users WHERE Archived = 0 ORDER BY LastName, FirstName" />
        <div class="panel">
            <p class="headingText">Timesheet Assignment</p>
            <table>
                <tr>
                    <td>Available users<br /><select id="lstAvailableUsers" runat="server" multiple="true" size="12" DataSourceID="dsUsers" DataTextField="FullName" DataValueField="UserID"></select></td>
                    <td>
                        <input type="button" value="Add &gt;" onclick="cmdMove('lstAvailableUsers', 'lstCurrentUsers');" /><br />
                        <input type="button" value="&lt; Remove" onclick="cmdMove('lstCurrentUsers', 'lstAvailableUsers');" />
                    </td>
                    <td>Keeping time<br /><select id="lstCurrentUsers" runat="server" multiple="true" size="12"></select></td>
                </tr>
            </table>
            <input type="button" value="OK" onclick="cmdOK();" />
            <input type="button" value="Cancel" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
