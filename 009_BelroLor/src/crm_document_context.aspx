<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="crm_document_context.aspx.vb" Inherits="BelroLor.crm_document_context" %>
<%-- The CRM documents' right-click menu (in a frame of the document list): Open, New folder, Upload, Properties, Delete;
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
        <div onmouseover="this.className='ContextMenuItemOver'" onmouseout="this.className=''" onclick="parent.cmdContextMenu(2);">New folder</div>
        <div onmouseover="this.className='ContextMenuItemOver'" onmouseout="this.className=''" onclick="parent.cmdContextMenu(3);">Upload</div>
        <div onmouseover="this.className='ContextMenuItemOver'" onmouseout="this.className=''" onclick="parent.cmdContextMenu(4);">Properties</div>
        <div onmouseover="this.className='ContextMenuItemOver'" onmouseout="this.className=''" onclick="parent.cmdContextMenu(5);">Delete</div>
    </form>
</body>
</html>
