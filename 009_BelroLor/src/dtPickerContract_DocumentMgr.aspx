<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="dtPickerContract_DocumentMgr.aspx.vb" Inherits="BelroLor.context_menu" %>
<%-- The contract documents' right-click menu (shown at the pointer in ContractDocumentList): Open, Upload, Delete;
     each item calls the list's cmdContextMenu(n). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <title>Menu</title>
    <style type="text/css">
        body { margin: 0; font: 9pt sans-serif; }
        div { padding: 3px 12px; cursor: pointer; }
        .ContextMenuItemOver { background-color: #CCE8FF; }
    </style>
</head>
<body>
    <form id="Form1" runat="server">
        <div onmouseover="this.className='ContextMenuItemOver'" onmouseout="this.className=''" onclick="parent.cmdContextMenu(1);">Open</div>
        <div onmouseover="this.className='ContextMenuItemOver'" onmouseout="this.className=''" onclick="parent.cmdContextMenu(2);">Upload</div>
        <div onmouseover="this.className='ContextMenuItemOver'" onmouseout="this.className=''" onclick="parent.cmdContextMenu(3);">Delete</div>
    </form>
</body>
</html>
