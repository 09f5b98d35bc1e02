<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_queue_user_groups.aspx.vb" Inherits="BelroLor.manage_queue_user_groups" EnableEventValidation="false" %>
<%-- A queue member's skill groups and security profile (?queueid=N): choosing the user (lstUsers) loads
     them; groups move between the queue's groups and the user's; OK (close) or Apply (stay, hdnMode=1)
     posts the user's groups as memlist with the chosen profile. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><asp:Literal ID="ltPageTitle" runat="server" /></title>
    <script type="text/javascript">
        function MoveItem(SelectFrom, SelectTo) {
            var FromList = document.Form1.elements[SelectFrom], ToList = document.Form1.elements[SelectTo];
            if (FromList.disabled || FromList.selectedIndex == -1) return;
            ToList.options[ToList.options.length] = new Option(FromList.options[FromList.selectedIndex].text, FromList.options[FromList.selectedIndex].value);
            FromList.options[FromList.selectedIndex] = null;
            SelectAllTeam();
        }
        function SelectAllTeam() {
            var values = [], lst = document.Form1.lstCurrent;
            for (var i = 0; i < lst.options.length; i++) values.push(lst.options[i].value);
            document.Form1.memlist.value = values.join(",");
        }
    </script>
</head>
<body onload="SelectAllTeam();">
    <form id="Form1" runat="server">
        <asp:Literal ID="Literal1" runat="server" />
        <input type="hidden" name="memlist" id="memlist" value="" />
        <input type="hidden" id="hdnMode" runat="server" value="0" />
        <div class="panel">
            <p class="headingText"><asp:Label ID="lblQueueName" runat="server" /></p>
            <table class="table">
                <tr><td>User</td><td><asp:DropDownList ID="lstUsers" runat="server" CssClass="form-control" AutoPostBack="true" OnSelectedIndexChanged="ControlUpdate" /></td></tr>
                <tr><td>Security profile</td><td><asp:DropDownList ID="lstSecProfiles" runat="server" CssClass="form-control" /></td></tr>
            </table>
            <table class="table">
                <tr><th>Skill groups of the queue</th><th>The user's skill groups</th></tr>
                <tr>
                    <td><select id="lstAvailable" runat="server" size="10" class="form-control" onclick="MoveItem('lstAvailable', 'lstCurrent');"></select></td>
                    <td><select id="lstCurrent" runat="server" size="10" class="form-control" onclick="MoveItem('lstCurrent', 'lstAvailable');"></select></td>
                </tr>
            </table>
            <input type="button" id="btnOK" runat="server" class="btn btn-primary" value="OK" disabled="disabled" onclick="SelectAllTeam(); document.Form1.hdnMode.value = '0';" onserverclick="Update_Click" />
            <input type="button" id="btnApply" runat="server" class="btn" value="Apply" disabled="disabled" onclick="SelectAllTeam(); document.Form1.hdnMode.value = '1';" onserverclick="Update_Click" />
            <input type="button" class="btn" value="Close" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
