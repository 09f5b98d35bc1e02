<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="full_text_search.aspx.vb" Inherits="BelroLor.full_text_search" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><%# strTabName %></title>

    <script type="text/javascript">

        // The record types offered come from the licence; without one there is nothing to search.
        function cmdSearch() {
            var f = document.Form1;
            if (f.lstRecordType.options.length == 0) {
                document.getElementById("divClientMsg").innerHTML = "No record types are licensed for searching.";
                return;
            }
            f.startDate.value = f.field4.value + "/" + f.field3.value + "/" + f.field2.value;
            f.endDate.value = f.field7.value + "/" + f.field6.value + "/" + f.field5.value;
            f.hdnPrint.value = "";
            f.txtDir.value = "0";
            f.submit();
        }

        function cmdPrint() {
            var f = document.Form1;
            if (f.lstRecordType.options.length == 0) return;
            f.hdnPrint.value = "1";
            f.submit();
            f.hdnPrint.value = "";
        }

        function cmdSort(intOrderBy) {
            document.Form1.txtOrderByID.value = intOrderBy;
            document.Form1.submit();
        }

        function cmdPage(intDir) {
            document.Form1.txtDir.value = intDir;
            document.Form1.submit();
        }

        function cmdRecordClick(objRow, intRecordID) {
            var rows = objRow.parentNode.rows;
            for (var i = 0; i < rows.length; i++) rows[i].className = rows[i].className.replace(" selectedRow", "");
            objRow.className += " selectedRow";
        }

        // Opens a found record (intMode 1 edit, 4 print) in the form of its type.
        function cmdRecordDblClick(intRecordID, intMode) {
            var t = document.Form1.lstRecordType.value;
            var page = t == "4" ? "manage_problem_rich.aspx?problemid=" : (t == "8" ? "manage_changerequest_rich.aspx?changerequestid=" : "manage_call_rich.aspx?callid=");
            window.open(page + intRecordID + (intMode == 4 ? "&print=1" : ""), "_blank");
        }

        function cmdUnlockRecord(intRecordID) {
            document.Form1.txtUnlockRecordID.value = intRecordID;
            document.Form1.submit();
        }

    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnPrint" runat="server" />
        <input type="hidden" id="startDate" runat="server" />
        <input type="hidden" id="endDate" runat="server" />
        <input type="hidden" id="txtUnlockRecordID" runat="server" />
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="txtDir" runat="server" />

        <div id="divHeader" runat="server">
            <p class="headingText"><%# strTabName %></p>
            <asp:Label ID="lblTemp" runat="server" />
            <table class="form-table">
                <tr><td>Search in</td><td><select id="lstRecordType" runat="server"></select></td>
                    <td>Keywords</td><td><asp:TextBox ID="txtKeywords" runat="server" /> <asp:DropDownList ID="lstSearchUsing" runat="server" /></td></tr>
                <tr><td>Queue</td><td><asp:DropDownList ID="lstQueue" runat="server" /></td>
                    <td>Status</td><td><asp:DropDownList ID="lstStatus" runat="server" /></td></tr>
                <tr><td>Date</td><td><asp:DropDownList ID="lstDateField" runat="server" /></td><td></td><td></td></tr>
                <tr><td>From</td><td><select id="field2" runat="server"></select><select id="field3" runat="server"></select><select id="field4" runat="server"></select></td>
                    <td>To</td><td><select id="field5" runat="server"></select><select id="field6" runat="server"></select><select id="field7" runat="server"></select></td></tr>
            </table>
            <input type="button" value="Search" onclick="cmdSearch();" />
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
                <asp:BoundColumn DataField="PriorityLabel" />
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
