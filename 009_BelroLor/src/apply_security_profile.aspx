<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="apply_security_profile.aspx.vb" Inherits="BelroLor.apply_security_profile" EnableEventValidation="false" %>
<%-- The CRM security profiles of a user (?UserID=N), opened from usermain.aspx: profiles move between the
     available and current lists; OK posts the current ones as memlist and closes. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - CRM security profiles</title>
    <script type="text/javascript">
        function MoveItem(SelectFrom, SelectTo) {
            var FromList = document.Form1.elements[SelectFrom], ToList = document.Form1.elements[SelectTo];
            if (FromList.selectedIndex == -1) return;
            ToList.options[ToList.options.length] = new Option(FromList.options[FromList.selectedIndex].text, FromList.options[FromList.selectedIndex].value);
            FromList.options[FromList.selectedIndex] = null;
            SelectAllTeam();
        }
        function SelectAllTeam() {
            var values = [], lst = document.Form1.lstCurrent;
            for (var i = 0; i < lst.options.length; i++) values.push(lst.options[i].value);
            document.Form1.memlist.value = values.join(",");
        }
        function cmdOK() {
            SelectAllTeam();
            document.Form1.submit();
        }
    </script>
</head>
<body onload="SelectAllTeam();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnUserID" runat="server" />
        <input type="hidden" id="memlist" runat="server" />
        <div class="panel">
            <p class="headingText">CRM security profiles</p>
            <table class="table">
                <tr><th>Available profiles</th><th>The user's profiles</th></tr>
                <tr>
                    <td><select id="lstAvailable" runat="server" size="10" class="form-control" onclick="MoveItem('lstAvailable', 'lstCurrent');"></select></td>
                    <td><select id="lstCurrent" runat="server" size="10" class="form-control" onclick="MoveItem('lstCurrent', 'lstAvailable');"></select></td>
                </tr>
            </table>
            <input type="button" id="btnOK" runat="server" class="btn btn-primary" value="OK" onclick="cmdOK();" />
            <input type="button" class="btn" value="Cancel" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
