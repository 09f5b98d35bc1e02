<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="addressSelection.aspx.vb" Inherits="BelroLor.AddressSelection" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Select an address</title>

    <script type="text/javascript">

        // The contact's addresses (?ContactID): the chosen one's name goes to the opener's field named updateField,
        // its id to hiddenField; To adds it to the chosen ones (hdnTo) to hand on together.
        var strUpdateField = "<%# HttpUtility.JavaScriptStringEncode(strUpdateField) %>";
        var strHiddenField = "<%# HttpUtility.JavaScriptStringEncode(strHiddenField) %>";

        function cmdFilter() {
            var t = document.Form1.txtName.value.toLowerCase(), s = document.Form1.selAddresses;
            for (var i = 0; i < s.options.length; i++) s.options[i].style.display = s.options[i].text.toLowerCase().indexOf(t) >= 0 ? "" : "none";
        }

        function cmdTo() {
            var s = document.Form1.selAddresses, h = document.Form1.hdnTo;
            if (s.selectedIndex < 0) return;
            var o = s.options[s.selectedIndex], a = h.value == "" ? [] : h.value.split("|");
            if (a.indexOf(o.value + "," + o.text) < 0) a.push(o.value + "," + o.text);
            h.value = a.join("|");
            document.getElementById("spnTo").innerHTML = a.map(function (x) { return x.substring(x.indexOf(",") + 1); }).join("; ");
        }

        function cmdSet(strNames, strIDs) {
            var w = window.opener;
            if (w && !w.closed) {
                var f = w.document.forms[0];
                if (strUpdateField != "" && f[strUpdateField]) f[strUpdateField].value = strNames;
                if (strHiddenField != "" && f[strHiddenField]) f[strHiddenField].value = strIDs;
            }
            window.close();
        }

        function cmdOK() {
            var h = document.Form1.hdnTo.value;
            if (h == "") cmdTo();
            h = document.Form1.hdnTo.value;
            if (h == "") { alert("Please select an address."); return; }
            var a = h.split("|"), names = [], ids = [];
            for (var i = 0; i < a.length; i++) { ids.push(a[i].substring(0, a[i].indexOf(","))); names.push(a[i].substring(a[i].indexOf(",") + 1)); }
            cmdSet(names.join("; "), ids.join(","));
        }

        function cmdClear() { cmdSet("", ""); }

        function cmdCancel() { window.close(); }

    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnSortBy" runat="server" />
        <input type="hidden" id="hdnMaxPages" runat="server" />
        <input type="hidden" id="hdnTo" runat="server" />
        <p>Name <input type="text" id="txtName" runat="server" onkeyup="cmdFilter();" /></p>
        <select id="selAddresses" runat="server" size="12" style="width:100%" ondblclick="cmdOK();"></select>
        <p><input type="button" id="btnTo" runat="server" value="To" onclick="cmdTo();" /> <span id="spnTo"></span></p>
        <div class="toolbar">
            <input type="button" id="btnOK" runat="server" value="OK" onclick="cmdOK();" />
            <input type="button" id="btnClear" runat="server" value="Clear" onclick="cmdClear();" />
            <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="cmdCancel();" />
        </div>
    </form>
</body>
</html>
