<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="link_to_child.aspx.vb" Inherits="BelroLor.link_to_child" EnableEventValidation="false" %>
<%-- Make another record a child of this one (?recordid=N&recordtypeid=1|4|8): the number typed in
     txtLinkRecordID gets this record as its parent (CallPID / ProblemPID / ChangeRequestPID); the page says
     whether a record of that number was linked and closes itself when one was. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Link a child record</title>
    <script type="text/javascript">
        function cmdOK() {
            var f = document.Form1;
            if (isNaN(parseInt(f.txtLinkRecordID.value, 10))) { alert("Enter a record number."); return; }
            f.submit();
        }
        function init() {
            if ("<%= blnLinked %>" == "True") {
                if (window.opener) try { window.opener.location.reload(); } catch (e) { }
                window.close();
            }
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <% If IsPostBack Then %><p id="divSaved"><%= If(blnLinked, "Linked.", "Not linked: " & Server.HtmlEncode(lblCustLabel1.Text & " " & txtLinkRecordID.Value) & " was not found.") %></p><% End If %>
        <p>Child <asp:Label ID="lblCustLabel1" runat="server" /> number: <input type="text" id="txtLinkRecordID" runat="server" size="10" /></p>
        <input type="button" id="btnOK" runat="server" value="OK" onclick="cmdOK();" />
        <input type="button" id="btnCancel" runat="server" value="Cancel" onclick="window.close();" />
    </form>
</body>
</html>
