<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="attachments.aspx.vb" Inherits="GalneVo.attachments" %>
<!DOCTYPE html>
<html>
<head>
    <title>Attachments</title>
    <script type="text/javascript">
        function cmdDelete(name) {
            document.getElementById('hdnDelFilename').value = name;
            document.getElementById('hdnPageMode').value = '-1';
            document.forms[0].submit();
        }
    </script>
</head>
<body id="pgBody" runat="server">
    <form id="Form1" method="post" enctype="multipart/form-data" runat="server">
        <input type="file" id="filAttachment" name="filAttachment" onchange="document.forms[0].submit();" />
        <input type="hidden" id="hdnPageMode" runat="server" />
        <input type="hidden" id="hdnDelFilename" runat="server" />
        <input type="hidden" name="callid" value="<%= _intCallID %>" />
        <input type="hidden" name="updateguid" value="<%= Server.HtmlEncode(_strUpdateGUID) %>" />
        <asp:DataGrid ID="dgAttachments" runat="server" AutoGenerateColumns="False" ShowHeader="False">
            <Columns>
                <asp:BoundColumn DataField="FileName" />
                <asp:BoundColumn DataField="FileSize" DataFormatString="{0} bytes" />
                <asp:TemplateColumn><ItemTemplate><a href="javascript:cmdDelete('<%# HttpUtility.JavaScriptStringEncode(CStr(Eval("FileName"))) %>');">Delete</a></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Literal ID="ltAttachmentList" runat="server" />
    </form>
</body>
</html>
