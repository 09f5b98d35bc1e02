<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="OrganizationSelection.aspx.vb" Inherits="BelroLor.OrganizationSelection" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Select an organisation</title>

    <script type="text/javascript">

        // The chosen organisation's name goes to the opener's field named updateField, its id to hiddenField.
        var strUpdateField = "<%# HttpUtility.JavaScriptStringEncode(strUpdateField) %>";
        var strHiddenField = "<%# HttpUtility.JavaScriptStringEncode(strHiddenField) %>";

        function cmdFilter() {
            var t = document.Form1.txtName.value.toLowerCase(), s = document.Form1.selOrganizations;
            for (var i = 0; i < s.options.length; i++) s.options[i].style.display = s.options[i].text.toLowerCase().indexOf(t) >= 0 ? "" : "none";
        }

        function cmdSet(strName, strID) {
            var w = window.opener;
            if (w && !w.closed) {
                var f = w.document.forms[0];
                if (strUpdateField != "" && f[strUpdateField]) f[strUpdateField].value = strName;
                if (strHiddenField != "" && f[strHiddenField]) f[strHiddenField].value = strID;
            }
            window.close();
        }

        function cmdOK() {
            var s = document.Form1.selOrganizations;
            if (s.selectedIndex < 0) { alert("Please select an organisation."); return; }
            cmdSet(s.options[s.selectedIndex].text, s.options[s.selectedIndex].value);
        }

        function cmdClear() { cmdSet("", ""); }

        function cmdCancel() { window.close(); }

    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnSortBy" runat="server" />
        <input type="hidden" id="hdnMaxPages" runat="server" />
        <p>Name <input type="text" id="txtName" runat="server" onkeyup="cmdFilter();" /></p>
        <select id="selOrganizations" runat="server" size="15" style="width:100%" ondblclick="cmdOK();"></select>
        <div class="toolbar">
            <input type="button" id="btnOK" runat="server" value="OK" onclick="cmdOK();" />
            <input type="button" id="btnClear" runat="server" value="Clear" onclick="cmdClear();" />
            <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="cmdCancel();" />
        </div>
    </form>
</body>
</html>
