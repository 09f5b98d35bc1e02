<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="locked_record.aspx.vb" Inherits="BelroLor.locked_record" %>
<%-- A record that someone else holds (?recordtypeid=1|4|8&recordid=N&lockedby=name). Unlock (shown to administrators
     and to users whose security profile may unlock) posts RecordTypeID and RecordID to api/System/UnlockRecord/{token}. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Record locked</title>
    <script type="text/javascript">
        var gToken = "<%= HttpUtility.JavaScriptStringEncode(gToken) %>";
        var gUserID = <%= gUserID %>;
        function cmdUnlock() {
            var f = document.form1;
            var req = new XMLHttpRequest();
            req.open("POST", "api/System/UnlockRecord/" + encodeURIComponent(gToken), true);
            req.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
            req.onreadystatechange = function () {
                if (req.readyState != 4) return;
                var a = [];
                try { a = JSON.parse(req.responseText); } catch (e) { }
                alert(a.length ? a.join("\n") : "The record could not be unlocked.");
                if (a.length && a[0] == "Unlock Success!") {
                    if (window.opener) try { window.opener.location.reload(); } catch (e) { }
                    window.close();
                }
            };
            req.send("RecordTypeID=" + encodeURIComponent(f.hdnRecordTypeID.value) + "&RecordID=" + encodeURIComponent(f.hdnRecordID.value));
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <p id="divLocked">This record is locked by <b><%= RecordLockedBy %></b>.</p>
        <input type="button" id="btnUnlock" runat="server" value="Unlock" onclick="cmdUnlock();" />
        <input type="button" value="Close" onclick="window.close();" />
    </form>
</body>
</html>
