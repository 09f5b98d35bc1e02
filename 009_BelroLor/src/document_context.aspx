<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="document_context.aspx.vb" Inherits="BelroLor.document_context" %>
<%-- The document library's right-click menu (in a frame of documentexplorer.aspx): Open, and Delete for users who
     may manage the library (otherwise shown disabled). Each item calls the library's cmdContextMenu(n). --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <title>Menu</title>
    <style type="text/css">
        body { margin: 0; font: 9pt sans-serif; }
        div { padding: 3px 12px; cursor: pointer; }
        .ContextMenuItemOver { background-color: #CCE8FF; }
        .ContextMenuItemDisabled { color: #999; cursor: default; }
    </style>
</head>
<body>
    <form id="Form1" runat="server">
        <div id="CM_item_1" onmouseover="this.className='ContextMenuItemOver'" onmouseout="this.className=''" onclick="parent.cmdContextMenu(1);">Open</div>
        <div id="CM_item_2" runat="server" onmouseover="this.className='ContextMenuItemOver'" onmouseout="this.className=''" onclick="parent.cmdContextMenu(2);">Delete</div>
    </form>
</body>
</html>
