<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="VelveRex_calls_context.aspx.vb" Inherits="BelroLor.VelveRex_calls_context" %>
<%-- The right-click menu of a CRM record's calls (velverex_calls.aspx, shown there at the pointer): Open, Unlock,
     Mark as read; each item calls the list's cmdContextMenu(n). --%>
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
        <div onmouseover="this.className='ContextMenuItemOver'" onmouseout="this.className=''" onclick="parent.cmdContextMenu(2);">Unlock</div>
        <div onmouseover="this.className='ContextMenuItemOver'" onmouseout="this.className=''" onclick="parent.cmdContextMenu(3);">Mark as read</div>
    </form>
</body>
</html>
