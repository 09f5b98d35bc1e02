<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crm_security_groups.aspx.vb" Inherits="BelroLor.SecurityGroups" %>
<%-- Picks the security profiles (groups) that may see a CRM record: ?updatefield=<opener field>&parenttypeid&parentid
     [&ownerlist=1, 2]. OK writes the chosen SecProfileIDs as a comma list into the opener's field and closes. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Security groups</title>
    <script type="text/javascript">
        var strUpdateField = "<%# HttpUtility.JavaScriptStringEncode("" & strUpdateField) %>";
        function MoveItem(SelectFrom, SelectTo) {
            var FromList = document.Form1.elements[SelectFrom];
            var ToList = document.Form1.elements[SelectTo];
            if (FromList.selectedIndex == -1) { alert("You have not made a selection from the list"); return; }
            ToList.options[ToList.options.length] = new Option(FromList.options[FromList.selectedIndex].text, FromList.options[FromList.selectedIndex].value);
            FromList.options[FromList.selectedIndex] = null;
        }
        function cmdOK() {
            var lst = document.Form1.lstCurrentProfiles, ids = [], names = [];
            for (var i = 0; i < lst.options.length; i++) { ids.push(lst.options[i].value); names.push(lst.options[i].text); }
            if (window.opener && !window.opener.closed && strUpdateField != "") {
                var fld = window.opener.document.getElementById(strUpdateField);
                if (fld) fld.value = ids.join(", ");
                if (window.opener.cmdSecurityGroupsChanged) window.opener.cmdSecurityGroupsChanged(ids.join(", "), names.join(", "));
            }
            window.close();
        }
        function cmdClear() {
            var lst = document.Form1.lstCurrentProfiles;
            while (lst.options.length > 0) { lst.selectedIndex = 0; MoveItem("lstCurrentProfiles", "lstAvailableProfiles"); }
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnParentTypeID" runat="server" />
        <input type="hidden" id="hdnParentID" runat="server" />
        <input type="hidden" id="hdnFirstItem" runat="server" />
        <p>Record: <input type="text" id="txtName" runat="server" readonly="readonly" /></p>
        <table>
            <tr>
                <td><select id="lstAvailableProfiles" runat="server" size="10" ondblclick="MoveItem('lstAvailableProfiles','lstCurrentProfiles')"></select></td>
                <td><input type="button" value="&gt;" onclick="MoveItem('lstAvailableProfiles','lstCurrentProfiles')" /><br />
                    <input type="button" value="&lt;" onclick="MoveItem('lstCurrentProfiles','lstAvailableProfiles')" /></td>
                <td><select id="lstCurrentProfiles" runat="server" size="10" ondblclick="MoveItem('lstCurrentProfiles','lstAvailableProfiles')"></select></td>
            </tr>
        </table>
        <input type="button" id="btnOK" runat="server" value="OK" onclick="cmdOK();" />
        <input type="button" id="btnClear" runat="server" value="Clear" onclick="cmdClear();" />
        <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" />
    </form>
</body>
</html>
