<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="goto_record.aspx.vb" Inherits="BelroLor.goto_record" %>
<%-- A record by its number (?recordid=N, the link a notice mail carries): the calls, problems, change requests and
     tasks of that number, each with its Goto; one found is opened at once. A call is checked first through
     gotocall.asmx (found, in one of the user's queues, locked: then opened read-only). --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Goto record</title>
    <script type="text/javascript">
        var gUserID = "<%= CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID %>";
        function showMessage(strText) { var d = document.getElementById("divMessage"); d.innerHTML = strText; d.style.display = ""; }
        function cmdGotoRecord(intRecordID, intRecordTypeID) {
            if (intRecordTypeID == 4) { window.location = "manage_problem_rich.aspx?problemid=" + intRecordID; return; }
            if (intRecordTypeID == 8) { window.location = "manage_changerequest_rich.aspx?changerequestid=" + intRecordID; return; }
            if (intRecordTypeID == 99) { window.location = "manage_action_rich.aspx?taskid=" + intRecordID; return; }
            var req = new XMLHttpRequest();
            req.open("POST", "gotocall.asmx/CheckCall", true);
            req.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
            req.onreadystatechange = function () {
                if (req.readyState != 4) return;
                if (req.status != 200 || !req.responseXML) { showMessage("The record could not be checked."); return; }
                var v = function (strTag) { var n = req.responseXML.getElementsByTagName(strTag)[0]; return n ? n.textContent : ""; };
                if (v("callvalid") != "true") showMessage("Record " + intRecordID + " was not found.");
                else if (v("uservalid") != "true") showMessage("You are not a member of this record's queue.");
                else if (v("calllocked") != "0") {
                    showMessage("Record " + intRecordID + " is locked by " + v("lockedby") + ": it opens read-only.");
                    window.location = "manage_call_rich.aspx?mode=-1&callid=" + intRecordID;
                }
                else window.location = "manage_call_rich.aspx?callid=" + intRecordID;
            };
            req.send("intCallID=" + intRecordID + "&intUserID=" + gUserID + "&intFMode=0");
        }
        function init() {
            var f = document.form1;
            if (f.hdnRecordCount.value == "1") cmdGotoRecord(f.hdnRecordID.value, parseInt(f.hdnRecordTypeID.value, 10));
            else if (f.hdnRecordCount.value == "0") showMessage("No record numbered " + f.hdnRecordID.value.replace(/</g, "&lt;") + " was found.");
        }
    </script>
</head>
<body onload="init();">
    <form id="form1" runat="server">
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <input type="hidden" id="hdnRecordCount" runat="server" />
        <h3>Record <asp:Label ID="lblRecordNo" runat="server" /></h3>
        <div id="divMessage" style="display:none"></div>
        <asp:Literal ID="ltrGotoCall" runat="server" Visible="false" />
        <asp:Literal ID="ltrGotoProblem" runat="server" Visible="false" />
        <asp:Literal ID="ltrGotoRFC" runat="server" Visible="false" />
        <asp:Literal ID="ltrGotoTask" runat="server" Visible="false" />
        <asp:HyperLink ID="hypGotoCall" runat="server" Visible="false" />
        <asp:HyperLink ID="hypGotoProblem" runat="server" Visible="false" />
        <asp:HyperLink ID="hypGotoRFC" runat="server" Visible="false" />
        <asp:HyperLink ID="hypGotoTask" runat="server" Visible="false" />
    </form>
</body>
</html>
