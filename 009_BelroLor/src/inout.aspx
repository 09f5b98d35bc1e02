<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="inout.aspx.vb" Inherits="BelroLor.inout" %>
<%-- In/out: the user (or, with ?mode=1, another user) goes in or out by a call template of inout_settings.xml. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - In/Out</title>

    <script type="text/javascript">

        function cmdSave() {
            var f = document.form1;
            if (f.lstReason.value == "0") {
                alert("Please select a reason.");
                return;
            }
            // A disabled list is not posted: the status is then the user's own.
            if (f.lstActionFor.disabled) {
                f.lstActionFor.disabled = false;
                f.lstActionFor.value = "0";
            }
            f.submit();
        }

        function init() {
            if (document.form1.hdnClose.value == "1") {
                try { window.opener.location.reload(); } catch (err) { }
                window.close();
            }
        }

    </script>
</head>
<body onload="init();">
    <form id="form1" runat="server">
        <input type="hidden" id="hdnRecordID" runat="server" value="0" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" value="1" />
        <input type="hidden" id="hdnClose" runat="server" value="0" />
        <input type="hidden" id="hdnCurrentStatus" runat="server" value="" />
        <div class="panel">
            <p class="headingText">In/Out</p>
            <p>Current status: <asp:Label ID="lblAvailability" runat="server" /></p>
            <label for="lstActionFor">For</label>
            <select id="lstActionFor" runat="server"></select>
            <label for="lstReason">Reason</label>
            <select id="lstReason" runat="server"></select>
            <label for="lstTime">Back in</label>
            <select id="lstTime" runat="server">
                <option value="">{ Default }</option>
                <option value="15">15 minutes</option>
                <option value="30">30 minutes</option>
                <option value="60">1 hour</option>
                <option value="120">2 hours</option>
                <option value="240">4 hours</option>
                <option value="480">8 hours</option>
            </select>
            <label for="txtNotes">Notes</label>
            <textarea id="txtNotes" runat="server" rows="4" cols="40"></textarea>
            <p class="errortext"><asp:Label ID="lblError" runat="server" /></p>
            <input type="button" value="OK" onclick="cmdSave();" />
            <input type="button" value="Cancel" onclick="window.close();" />
        </div>
    </form>
</body>
</html>
