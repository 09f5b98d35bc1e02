<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="TableEditMain.aspx.vb" Inherits="BelroLor.TableEditMain" %>
<%-- Lookup lists: choose a list registered in tbl_SystemTables; its entries open below
     (TableEditRecordList.aspx). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Lookup lists</title>
    <script type="text/javascript">
        function cmdChangeTable() {
            frames["frmRecords"].location = "TableEditRecordList.aspx?systableid=" + document.Form1.lstAvailableTables.value;
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <div class="panel">
            <p class="headingText">Lookup lists</p>
            <asp:DropDownList ID="lstAvailableTables" runat="server" CssClass="form-control" />
            <iframe name="frmRecords" src="TableEditRecordList.aspx?systableid=0" class="mainframe"></iframe>
        </div>
    </form>
</body>
</html>
