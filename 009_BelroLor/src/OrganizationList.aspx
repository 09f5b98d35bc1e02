<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="OrganizationList.aspx.vb" Inherits="BelroLor.OrganizationList" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# oGlobalSettings.SysLabels("SysLabel101") %></title>

    <script type="text/javascript">

        function CmdSort(intSortBy) {
            document.Form1.hdnSortBy.value = intSortBy;
            document.Form1.submit();
        }

        function CmdPage(intDir) {
            document.Form1.hdnDir.value = intDir;
            document.Form1.submit();
        }

        function CmdRecordClick(objRow) {
            var rows = objRow.parentNode.rows;
            for (var i = 0; i < rows.length; i++) rows[i].className = rows[i].className.replace(" selectedRow", "");
            objRow.className += " selectedRow";
        }

        // The clicked row's summary, in the summary frame under the list.
        function CmdOpenSummary(strID) {
            document.getElementById("frmSummary").src = "OrganizationSummary.aspx?OrganizationID=" + strID;
        }

        function CmdEditOrganization(strID) {
            window.open("ManageOrganization.aspx?OrganizationID=" + strID, "_blank");
        }

        function CmdNewOrganization() {
            window.open("ManageOrganization.aspx", "_blank");
        }

        function CmdUnlockRecord(strID, intUserID) {
            window.open("unlock_crm_record.aspx?parenttypeid=1&parentid=" + strID, "_blank");
        }

        function CmdRecordSearchTime(strID) {
            window.status = strID;
        }

        // Marks the checked rows as to be deleted (archived).
        function CmdArchive() {
            document.Form1.hdnDelete.value = "1";
            document.Form1.submit();
        }

    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnSortBy" runat="server" />
        <input type="hidden" id="hdnMaxPages" runat="server" />
        <input type="hidden" id="hdnDir" runat="server" />
        <input type="hidden" id="hdnDelete" runat="server" />
        <input type="hidden" id="hdnAFilter" runat="server" />
        <input type="hidden" id="hdnUserID" runat="server" />
        <input type="hidden" id="hdnKeywords" runat="server" />
        <input type="hidden" id="hdnUsing" runat="server" />
        <input type="hidden" id="hdnSearchWithin" runat="server" />
        <input type="hidden" id="hdnDateField" runat="server" />
        <input type="hidden" id="hdnSDate" runat="server" />
        <input type="hidden" id="hdnEDate" runat="server" />
        <input type="hidden" id="hdnCategory1" runat="server" />
        <input type="hidden" id="hdnCategory2" runat="server" />

        <table id="Table1" runat="server" class="toolbar">
            <tr>
                <td><input type="button" value="New" onclick="CmdNewOrganization();" /></td>
                <td><input type="checkbox" id="chkShowArchive" runat="server" onclick="document.Form1.submit();" />
                    <span id="lblShowArchive" runat="server">Show archived</span>
                    <input type="button" id="btnArchive" runat="server" value="Archive" onclick="CmdArchive();" /></td>
            </tr>
        </table>

        <asp:GridView ID="gvOrganizations" runat="server" AutoGenerateColumns="false" CssClass="datagrid" GridLines="None" Width="100%">
            <Columns>
                <asp:TemplateField><ItemTemplate><asp:Image ID="imgSearch" runat="server" Visible="false" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Image ID="imgLock" runat="server" Visible="false" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Image ID="imgEmail" runat="server" Visible="false" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Image ID="imgNote" runat="server" Visible="false" /><input type="hidden" id="hdnOrganizationID" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblOrganization" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblPrimaryContact" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblTelephone" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblFax" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:HyperLink ID="hypEmail" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:HyperLink ID="hypWeb" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:CheckBox ID="chkDelete" runat="server" /></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
        <p class="systemtext"><asp:Label ID="lblSysMsg" runat="server" Text="No records found." /></p>

        <table id="tblPager" runat="server" class="pager">
            <tr>
                <td><input type="button" id="btnPrev" runat="server" value="&lt;" onclick="CmdPage(-1);" />
                    <select id="lstPageNum" runat="server" onchange="CmdPage(0);"></select>
                    <input type="button" id="btnNext" runat="server" value="&gt;" onclick="CmdPage(1);" /></td>
                <td>Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
                    (<asp:Label ID="lblNumRecords" runat="server" /> records)</td>
            </tr>
        </table>
    </form>
    <iframe id="frmSummary" name="frmSummary" src="about:blank" style="width:100%;height:320px;border:0"></iframe>
</body>
</html>
