<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="getlogfile.aspx.vb" Inherits="BelroLor.getlogfile" %>
<%-- The log of a back-end service (?serviceid=1 dalvaRia, 2 obnoTia, 3 scheduler, 4 web services, 5 velveRex
     mail-in, 6 briteLio, 7 obdeZo, 8 assets agent, 9 service monitor) for administrators: the service's log file in
     the temp folder, or its rows in Azure table storage (paged with hdnNavDir, from the date in txtFilter). --%>
<!DOCTYPE html>
<html lang="en">
<head>
    <title>Service Log</title>
    <link href="css/belrolor.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript">
        function cmdNavigate(intDir) {
            document.form1.hdnNavDir.value = intDir;
            document.form1.submit();
        }
    </script>
</head>
<body>
    <form id="form1" method="post" runat="server">
        <input type="hidden" id="hdnPrevDate" runat="server" />
        <input type="hidden" id="hdnNextDate" runat="server" />
        <input type="hidden" id="hdnServiceID" runat="server" />
        <input type="hidden" id="hdnNavDir" runat="server" />
        <input type="hidden" id="hdnPageNum" runat="server" value="1" />
        <input type="hidden" id="hdnMaxPage" runat="server" />
        <p class="headingText"><asp:Label ID="lblHeader" runat="server" /></p>
        <div id="txtBody" runat="server" style="white-space: pre-wrap; font-family: monospace;"></div>
        <asp:GridView ID="gvLogs" runat="server" AutoGenerateColumns="false" CssClass="datagrid" Width="100%">
            <HeaderStyle CssClass="datagridHeader" />
            <Columns>
                <asp:BoundField DataField="LogDate" HeaderText="Date" />
                <asp:BoundField DataField="LogMessage" HeaderText="Message" />
            </Columns>
        </asp:GridView>
        <div id="divFooter1" runat="server">
            From <input type="text" id="txtFilter" runat="server" class="Textbox" />
            <input type="button" value="&lt;" onclick="cmdNavigate(-1);" />
            <input type="button" value="&gt;" onclick="cmdNavigate(1);" />
        </div>
        <div id="divFooter2" runat="server">
            <input type="button" value="Refresh" onclick="document.form1.submit();" />
        </div>
    </form>
</body>
</html>
