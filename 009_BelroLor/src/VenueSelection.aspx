<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="VenueSelection.aspx.vb" Inherits="BelroLor.VenueSelection" %>
<%-- Picks a venue for the opener (?updateField = its box for the venue's name, ?hiddenField = its field for the
     venue's ID): typing a name picks the first venue starting so; OK hands the chosen venue over, Clear empties
     both fields, Cancel closes. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Select a venue</title>
    <script type="text/javascript">
        var strUpdateField = "<%# HttpUtility.JavaScriptStringEncode(strUpdateField) %>", strHiddenField = "<%# HttpUtility.JavaScriptStringEncode(strHiddenField) %>";
        function setOpener(strName, strID) {
            try {
                var d = window.opener.document;
                if (strUpdateField != "" && d.getElementById(strUpdateField)) d.getElementById(strUpdateField).value = strName;
                if (strHiddenField != "" && d.getElementById(strHiddenField)) d.getElementById(strHiddenField).value = strID;
            } catch (err) { }
        }
        function cmdFind() {
            var s = document.getElementById("txtName").value.toLowerCase(), l = document.getElementById("selVenues");
            for (var i = 0; i < l.options.length; i++)
                if (l.options[i].text.toLowerCase().indexOf(s) == 0) { l.selectedIndex = i; return; }
        }
        function cmdOK() {
            var l = document.getElementById("selVenues");
            if (l.selectedIndex < 0) { alert("Please select a venue."); return; }
            setOpener(l.options[l.selectedIndex].text, l.options[l.selectedIndex].value);
            window.close();
        }
        function cmdClear() { setOpener("", ""); window.close(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnSortBy" runat="server" />
        <input type="hidden" id="hdnMaxPages" runat="server" />
        <div class="panel">
            <p class="headingText">Select a venue</p>
            <input type="text" id="txtName" runat="server" onkeyup="cmdFind();" /><br />
            <select id="selVenues" runat="server" size="12" style="width: 100%" ondblclick="cmdOK();"></select><br />
            <input type="button" id="btnOK" runat="server" class="btn btn-primary" value="OK" onclick="cmdOK();" />
            <input type="button" id="btnClear" runat="server" class="btn" value="Clear" onclick="cmdClear();" />
            <input type="button" id="btnCancel" runat="server" class="btn" value="Cancel" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
