<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="DueDate_Comments.aspx.vb" Inherits="BelroLor.DueDate_Comments" %>
<%-- Why a call's due date moved (?callid=N), asked by the call form when its due date changes: OK hands the reason
     to the form (cmdSetDueDateComments), which mails it with the due date change notice when saved. The child calls'
     box is enabled only when the call has open children. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Due date changed</title>
    <script type="text/javascript">
        function cmdOK() {
            var strComments = document.getElementById("txtComments").value;
            if (strComments.replace(/\s/g, "") == "") { alert("Enter why the due date changed."); return; }
            if (window.opener && window.opener.cmdSetDueDateComments) window.opener.cmdSetDueDateComments(strComments);
            window.close();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <p>Why has the due date changed?</p>
        <textarea id="txtComments" rows="5" cols="50"></textarea>
        <div><asp:CheckBox ID="cbOverride" runat="server" Text="Also for the open child calls" /></div>
        <input type="button" class="btn btn-primary" value="OK" onclick="cmdOK();" />
        <input type="button" class="btn" value="Cancel" onclick="window.close();" />
    </form>
</body>
</html>
