<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ContactSelection.aspx.vb" Inherits="BelroLor.ContactSelection" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Select contacts</title>

    <script type="text/javascript">

        // Each option's value: organisation id, organisation, contact id, distribution group id, first, middle and
        // last name, e-mail address. The opener's field named updateField gets the names (one, or several
        // joined by "; " when selMode is 2), its field named hiddenField the values (joined by "|").
        var strUpdateField = "<%# HttpUtility.JavaScriptStringEncode(strUpdateField) %>";
        var strHiddenField = "<%# HttpUtility.JavaScriptStringEncode(strHiddenField) %>";
        var intSelectMode = <%# intSelectMode %>;

        // Narrows the list to the names that hold the typed text.
        function cmdFilter() {
            var t = document.Form1.txtName.value.toLowerCase(), s = document.Form1.selContacts;
            for (var i = 0; i < s.options.length; i++) s.options[i].style.display = s.options[i].text.toLowerCase().indexOf(t) >= 0 ? "" : "none";
        }

        function cmdOK() {
            var s = document.Form1.selContacts, names = [], values = [];
            for (var i = 0; i < s.options.length; i++) {
                if (!s.options[i].selected) continue;
                var v = s.options[i].value.split(",");
                names.push(intSelectMode == 2 && v[7] != "" ? v[7] : s.options[i].text);
                values.push(s.options[i].value);
                if (intSelectMode != 2) break;
            }
            if (names.length == 0) { alert("Please select a contact."); return; }
            document.Form1.hdnTo.value = values.join("|");
            var w = window.opener;
            if (w && !w.closed) {
                var f = w.document.forms[0];
                if (strUpdateField != "" && f[strUpdateField]) {
                    var o = f[strUpdateField];
                    o.value = intSelectMode == 2 && o.value != "" ? o.value + "; " + names.join("; ") : names.join("; ");
                }
                if (strHiddenField != "" && f[strHiddenField]) {
                    var h = f[strHiddenField];
                    h.value = intSelectMode == 2 && h.value != "" ? h.value + "|" + values.join("|") : (intSelectMode == 2 ? values.join("|") : values[0].split(",")[2]);
                }
                // A distribution group (ManageDistributionGroup.aspx) takes the chosen contacts as members.
                if (typeof w.CmdAddMember == "function") {
                    for (var j = 0; j < values.length; j++) { var c = values[j].split(",")[2]; if (c != "-1") w.CmdAddMember(c); }
                }
            }
            window.close();
        }

        function cmdClear() {
            var w = window.opener;
            if (w && !w.closed) {
                var f = w.document.forms[0];
                if (strUpdateField != "" && f[strUpdateField]) f[strUpdateField].value = "";
                if (strHiddenField != "" && f[strHiddenField]) f[strHiddenField].value = "";
            }
            window.close();
        }

        function cmdCancel() {
            window.close();
        }

    </script>
</head>
<body onload="if (intSelectMode == 2) document.Form1.selContacts.multiple = true;">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnSortBy" runat="server" />
        <input type="hidden" id="hdnMaxPages" runat="server" />
        <input type="hidden" id="hdnTo" runat="server" />
        <p>Name <input type="text" id="txtName" runat="server" onkeyup="cmdFilter();" /></p>
        <select id="selContacts" runat="server" size="15" style="width:100%" ondblclick="cmdOK();"></select>
        <asp:DataGrid ID="dgSelectContact" runat="server" Visible="false" />
        <div class="toolbar">
            <input type="button" id="btnOK" runat="server" value="OK" onclick="cmdOK();" />
            <input type="button" id="btnClear" runat="server" value="Clear" onclick="cmdClear();" />
            <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="cmdCancel();" />
        </div>
    </form>
</body>
</html>
