<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="announcement_search.aspx.vb" Inherits="BelroLor.announcement_search" %>
<%-- Announcements search (only where EnableAnnouncements is set, else denied.aspx): keywords and a date range. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Announcements</title>
</head>
<body>
    <form id="form1" runat="server">
        <p>
            Keywords <input type="text" id="txtKeywords" runat="server" />
            From <input type="text" id="txtSDate" runat="server" />
            To <input type="text" id="txtEDate" runat="server" />
        </p>
    </form>
</body>
</html>
