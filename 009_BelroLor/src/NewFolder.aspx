<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="NewFolder.aspx.vb" Inherits="BelroLor.NewFolder" %>
<%-- A new folder of the document library under ?parentid=N (0 = top); OK posts the name, the page then
     closes itself and refreshes the library that opened it. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>New folder</title>
    <script type="text/javascript">
        function cmdOK() {
            var f = document.Form1;
            if (f.txtFolderName.value.replace(/\s/g, "") == "") { alert("Enter a folder name."); return; }
            f.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnParentID" runat="server" />
        <p>Folder name: <asp:TextBox ID="txtFolderName" runat="server" MaxLength="255" /></p>
        <input type="button" id="btnUpdate" runat="server" value="OK" onclick="cmdOK();" />
        <input type="button" value="Cancel" onclick="window.close();" />
    </form>
</body>
</html>
