<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ImagePreview.aspx.vb" Inherits="BelroLor.ImagePreview" EnableEventValidation="false" %>
<%-- Preview of a library image (?ImageID=N) and the size it is inserted at: Resize posts txtWidth/txtHeight,
     stored as the image's LastWidth/LastHeight. chkRatio keeps the original proportions (txtOWidth/txtOHeight).
     No code blocks here: the code behind adds a script to the page. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <title>Image preview</title>
    <script type="text/javascript">
        function cmdKeepRatio(blnWidth) {
            var f = document.Form1, w = parseFloat(f.txtOWidth.value), h = parseFloat(f.txtOHeight.value);
            if (!f.chkRatio.checked || !(w > 0) || !(h > 0)) return;
            if (blnWidth) f.txtHeight.value = Math.round(f.txtWidth.value * h / w);
            else f.txtWidth.value = Math.round(f.txtHeight.value * w / h);
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnImageID" runat="server" />
        <input type="hidden" id="hdnBase64Encoding" runat="server" />
        <p><asp:Image ID="imgPreview" runat="server" AlternateText="Preview" /><br /><asp:Label ID="lblPreview" runat="server" /></p>
        <p>Width <input type="text" id="txtWidth" runat="server" size="5" onchange="cmdKeepRatio(true);" />
            Height <input type="text" id="txtHeight" runat="server" size="5" onchange="cmdKeepRatio(false);" />
            <input type="checkbox" id="chkRatio" runat="server" checked="checked" /> Keep proportions
            (original <input type="text" id="txtOWidth" runat="server" size="5" readonly="readonly" /> x <input type="text" id="txtOHeight" runat="server" size="5" readonly="readonly" />)</p>
        <input type="button" id="btnResize" runat="server" value="Resize" onclick="document.Form1.submit();" />
    </form>
</body>
</html>
