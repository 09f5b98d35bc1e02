<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="search.aspx.vb" Inherits="BelroLor.search" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# strTabName %></title>

    <script type="text/javascript">

        function pad(n) { return (n < 10 ? "0" : "") + n; }

        // Runs the search of a tab: 0 standard (tab 1), 1 full text (tab 2). The record types offered come
        // from the licence; without one there is nothing to search.
        function cmdSearch(intMethod) {
            var f = document.Form1, p = intMethod == 1 ? "FT" : "";
            var lst = intMethod == 1 ? f.lstFTRecordType : f.lstRecordType;
            if (lst.options.length == 0) {
                document.getElementById("divClientMsg").innerHTML = "No record types are licensed for searching.";
                return;
            }
            f[p + "startDate"].value = f[p + "field4"].value + "/" + f[p + "field3"].value + "/" + f[p + "field2"].value;
            f[p + "endDate"].value = f[p + "field7"].value + "/" + f[p + "field6"].value + "/" + f[p + "field5"].value;
            f.hdnSearchMethod.value = intMethod;
            f.hdnPrint.value = "";
            f.txtDir.value = "0";
            f.submit();
        }

        function cmdPrint() {
            var f = document.Form1;
            if (f.hdnSearchMethod.value == "") return;
            f.hdnPrint.value = "1";
            f.submit();
            f.hdnPrint.value = "";
        }

        function cmdSort(intOrderBy) {
            var f = document.Form1;
            f.txtOrderByID.value = intOrderBy;
            f.submit();
        }

        function cmdPage(intDir) {
            var f = document.Form1;
            f.txtDir.value = intDir;
            f.submit();
        }

        function cmdRecordClick(objRow, intRecordID) {
            var rows = objRow.parentNode.rows;
            for (var i = 0; i < rows.length; i++) rows[i].className = rows[i].className.replace(" selectedRow", "");
            objRow.className += " selectedRow";
        }

        // Opens a found record (intMode 1 edit, 4 print) in the form of its type.
        function cmdRecordDblClick(intRecordID, intMode) {
            var f = document.Form1, t = f.hdnSearchMethod.value == "1" ? f.lstFTRecordType.value : f.lstRecordType.value;
            var page = t == "4" ? "manage_problem_rich.aspx?problemid=" : (t == "8" ? "manage_changerequest_rich.aspx?changerequestid=" : "manage_call_rich.aspx?callid=");
            window.open(page + intRecordID + (intMode == 4 ? "&print=1" : ""), "_blank");
        }

        function cmdUnlockRecord(intRecordID) {
            var f = document.Form1;
            f.txtUnlockRecordID.value = intRecordID;
            f.submit();
        }

        function cmdTab(intTab) {
            document.Form1.hdnTabID.value = intTab;
            document.getElementById("divTab1").style.display = intTab == 2 ? "none" : "";
            document.getElementById("divTab2").style.display = intTab == 2 ? "" : "none";
        }

        function init() {
            cmdTab(document.Form1.hdnTabID.value == "2" ? 2 : 1);
        }

    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server" onsubmit="return true;">
        <input type="hidden" id="hdnPrint" runat="server" />
        <input type="hidden" id="hdnSearchMethod" runat="server" />
        <input type="hidden" id="hdnTabID" runat="server" />
        <input type="hidden" id="startDate" runat="server" />
        <input type="hidden" id="endDate" runat="server" />
        <input type="hidden" id="FTstartDate" runat="server" />
        <input type="hidden" id="FTendDate" runat="server" />
        <input type="hidden" id="txtUnlockRecordID" runat="server" />
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" />

        <div id="divHeader" runat="server">
            <p class="headingText"><%# strTabName %></p>
            <span class="tab" onclick="cmdTab(1);">Search</span> | <span class="tab" onclick="cmdTab(2);">Full text search</span>
            <asp:Label ID="lblTemp" runat="server" />
        </div>

        <div id="divSearch" runat="server">
          <div id="divTab1">
            <table class="form-table">
                <tr><td>Search in</td><td><select id="lstRecordType" runat="server"></select></td>
                    <td>Keywords</td><td><asp:TextBox ID="txtKeywords" runat="server" /> <asp:DropDownList ID="lstSearchUsing" runat="server" /></td></tr>
                <tr><td>Search within</td><td><asp:DropDownList ID="lstSearchWithin" runat="server" /></td>
                    <td>Queue</td><td><asp:DropDownList ID="lstQueue" runat="server" /></td></tr>
                <tr><td>Status</td><td><asp:DropDownList ID="lstStatus" runat="server" /></td>
                    <td>Date</td><td><asp:DropDownList ID="lstDateField" runat="server" /></td></tr>
                <tr><td>From</td><td><select id="field2" runat="server"></select><select id="field3" runat="server"></select><select id="field4" runat="server"></select></td>
                    <td>To</td><td><select id="field5" runat="server"></select><select id="field6" runat="server"></select><select id="field7" runat="server"></select></td></tr>
            </table>
            <input type="button" value="Search" onclick="cmdSearch(0);" />
          </div>
          <div id="divTab2" style="display:none">
            <table class="form-table">
                <tr><td>Search in</td><td><select id="lstFTRecordType" runat="server"></select></td>
                    <td>Keywords</td><td><asp:TextBox ID="txtFTKeywords" runat="server" /> <asp:DropDownList ID="lstFTSearchUsing" runat="server" /></td></tr>
                <tr><td>Queue</td><td><asp:DropDownList ID="lstFTQueue" runat="server" /></td>
                    <td>Status</td><td><asp:DropDownList ID="lstFTStatus" runat="server" /></td></tr>
                <tr><td>Date</td><td><asp:DropDownList ID="lstFTDateField" runat="server" /></td><td></td><td></td></tr>
                <tr><td>From</td><td><select id="FTfield2" runat="server"></select><select id="FTfield3" runat="server"></select><select id="FTfield4" runat="server"></select></td>
                    <td>To</td><td><select id="FTfield5" runat="server"></select><select id="FTfield6" runat="server"></select><select id="FTfield7" runat="server"></select></td></tr>
            </table>
            <input type="button" value="Search" onclick="cmdSearch(1);" />
          </div>
          <input type="button" value="Export to Excel" onclick="cmdPrint();" />
          <p class="errortext" id="divClientMsg"></p>
        </div>

        <asp:Literal ID="ltSysMsg" runat="server" />
        <asp:DataGrid ID="dgSearchResults" runat="server" AutoGenerateColumns="false" OnItemDataBound="CheckRecord"
            CssClass="datagrid" GridLines="None" Width="100%">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgLocked" runat="server" Visible="false" /><asp:Image ID="imgEdit" runat="server" /><asp:Image ID="imgPrint" runat="server" /><asp:Image ID="imgAttachment" runat="server" Visible="false" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="alert" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="RecordID" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="recordStatus" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="priority" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="DueDate" DataFormatString="{0:g}" />
                <asp:TemplateColumn />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="recordDesc" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn />
                <asp:TemplateColumn />
                <asp:TemplateColumn />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="dateEntered" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>

        <table id="tblPager" runat="server" class="pager">
            <tr>
                <td><input type="button" id="btnPrev" runat="server" value="&lt;" onclick="cmdPage(-1);" />
                    <select id="lstPageNum" runat="server" onchange="cmdPage(0);"></select>
                    <input type="button" id="btnNext" runat="server" value="&gt;" onclick="cmdPage(1);" /></td>
                <td>Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
                    (<asp:Label ID="lblNumRecords" runat="server" /> records)</td>
            </tr>
        </table>
    </form>
</body>
</html>
