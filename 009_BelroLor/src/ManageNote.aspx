<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ManageNote.aspx.vb" Inherits="BelroLor.ManageNote" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# strPageTitle %></title>
    <script type="text/javascript">
        // Save (1) or save and close (2): any numeric hdnSave makes the postback save the note.
        function CmdSave(intMode) {
            var f = document.Form1;
            if (f.hdnReadonly.value == "1") return;
            if (f.txtSubject.value == "") { alert("Please enter a subject."); return; }
            f.hdnSave.value = intMode;
            f.submit();
        }
        function CmdClose() { window.close(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnReadonly" runat="server" value="0" />
        <input type="hidden" id="hdnSave" runat="server" />
        <input type="hidden" id="hdnNoteID" runat="server" />
        <input type="hidden" id="hdnParentID" runat="server" />
        <input type="hidden" id="hdnParentTypeID" runat="server" />
        <input type="hidden" id="hdnGroupOwnerIDList" runat="server" />
        <input type="hidden" id="hdnAddressNumber" runat="server" />
        <asp:PlaceHolder ID="plc1" runat="server" />
        <h3><%# strPageTitle %></h3>
        <table>
            <tr><td>Subject</td><td><input type="text" id="txtSubject" runat="server" size="60" /></td></tr>
            <tr><td>Note</td><td><asp:TextBox ID="txtMessage" runat="server" TextMode="MultiLine" Rows="12" Columns="60" /></td></tr>
        </table>
    </form>
    <script type="text/javascript">
        if (document.Form1.hdnSave.value == "2") window.close();
    </script>
</body>
</html>
