<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="UploadDocument.aspx.vb" Inherits="BelroLor.UploadDocument" %>
<%-- Upload a file into the document library folder ?parentid=N (0 = top); the page then closes itself and
     refreshes the library that opened it. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Upload a document</title>
    <script type="text/javascript">
        function cmdUpload() {
            var f = document.Form1;
            if (f.txtFilename.value == "") { alert("Choose a file."); return; }
            f.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server" enctype="multipart/form-data">
        <input type="hidden" id="hdnparentid" runat="server" />
        <p>File: <input type="file" id="txtFilename" runat="server" /></p>
        <input type="button" value="Upload" onclick="cmdUpload();" />
        <input type="button" value="Cancel" onclick="window.close();" />
    </form>
</body>
</html>
