<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="velverex_action_log_context.aspx.vb" Inherits="BelroLor.velverex_action_log_context" %>
<%-- The right-click menu of a CRM record's call history (velverex_action_log.aspx, shown there at the pointer):
     Open the call, Flag, Clear flag, Mark as unread, Mark as read, Send again; each item calls the list's
     cmdContextMenu(n) with its "mark as" code (0 opens). --%>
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
        <div onmouseover="this.className='ContextMenuItemOver'" onmouseout="this.className=''" onclick="parent.cmdContextMenu(0);">Open</div>
        <div onmouseover="this.className='ContextMenuItemOver'" onmouseout="this.className=''" onclick="parent.cmdContextMenu(1);">Flag</div>
        <div onmouseover="this.className='ContextMenuItemOver'" onmouseout="this.className=''" onclick="parent.cmdContextMenu(8);">Clear flag</div>
        <div onmouseover="this.className='ContextMenuItemOver'" onmouseout="this.className=''" onclick="parent.cmdContextMenu(9);">Mark as unread</div>
        <div onmouseover="this.className='ContextMenuItemOver'" onmouseout="this.className=''" onclick="parent.cmdContextMenu(16);">Mark as read</div>
        <div onmouseover="this.className='ContextMenuItemOver'" onmouseout="this.className=''" onclick="parent.cmdContextMenu(10);">Send again</div>
    </form>
</body>
</html>
