<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ixvadorContaxImport.aspx.vb" Inherits="BelroLor.ixvadorContaxImport" %>
<%-- Imports CRM contacts (CRMDSN) from an Excel sheet: Preview uploads it (upload\<guid>) and shows its rows with a
     column-to-field map, maps are saved and loaded by name (services/contacts_mapping_service.asmx, mappings\*.mp),
     Import adds or updates the contacts (View log: versaContaxViewLog.aspx). The Excel sheet is read through OleDb's Microsoft.ACE.OLEDB.12.0 provider; where it is missing (any machine
     without Microsoft Office's Access Database Engine) the preview reports the error in hdnSysMsg. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Import contacts</title>
    <script type="text/javascript">
        // The mapping service (services/contacts_mapping_service.asmx): LoadMappingFile gives {"Columns":[{"column":"1","name":"..."}...]} for a
        // saved map, SaveMappingFile stores the chosen destinations, column by column, under a name.
        function callService(strMethod, strData, fnDone) {
            var req = new XMLHttpRequest();
            req.open("POST", "services/contacts_mapping_service.asmx/" + strMethod, true);
            req.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
            req.onreadystatechange = function () {
                if (req.readyState != 4) return;
                var m = /<string[^>]*>([\s\S]*)<\/string>/.exec(req.responseText);
                var t = document.createElement("textarea");
                t.innerHTML = m ? m[1] : req.responseText;
                fnDone(req.status, t.value);
            };
            req.send(strData);
        }
        function destinations() { return document.querySelectorAll("select[name$='lstDestination']"); }
        function mappedFields() {
            var a = [], l = destinations();
            for (var i = 0; i < l.length; i++) a.push(l[i].value);
            return a.join(",");
        }
        function cmdPreview() {
            if (document.getElementById("txtFilename").value == "") { alert("Choose the Excel file."); return; }
            if (document.getElementById("txtSheetName").value == "") { alert("Type the name of its sheet."); return; }
            document.getElementById("hdnPreview").value = "1";
            document.Form1.submit();
        }
        function cmdImport() {
            document.getElementById("hdnMappingFields").value = mappedFields();
            document.getElementById("hdnDoImport").value = "1";
            document.Form1.submit();
        }
        function cmdSaveMapping() {
            var n = document.getElementById("txtMapFilename").value;
            if (n == "") { alert("Type a name for the mapping."); return; }
            callService("SaveMappingFile", "Filename=" + encodeURIComponent(n) + "&ColumnData=" + encodeURIComponent(mappedFields()), function (s, t) { alert(t); });
        }
        function cmdLoadMapping() {
            var n = document.getElementById("txtMapFilename").value;
            if (n == "") { alert("Choose a mapping."); return; }
            callService("LoadMappingFile", "Filename=" + encodeURIComponent(n), function (s, t) {
                if (s != 200) { alert("The mapping could not be loaded."); return; }
                var cols = JSON.parse(t).Columns, l = destinations();
                for (var i = 0; i < cols.length; i++) {
                    var k = parseInt(cols[i].column, 10) - 1;
                    if (k < l.length) l[k].value = cols[i].name;
                }
            });
        }
        function CmdRecordClick(row, strMapFilename) { if (strMapFilename != "") document.getElementById("txtMapFilename").value = strMapFilename; }
        function CmdRecordDblClick(row, strMapFilename) { CmdRecordClick(row, strMapFilename); cmdLoadMapping(); }
        function cmdViewLog() { window.open("versaContaxViewLog.aspx", "_blank"); }
        function init() {
            var m = document.getElementById("hdnSysMsg").value;
            if (m != "") { document.getElementById("lblSysMsg").innerHTML = ""; alert(m.replace(/\\n/g, "\n")); }
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server" enctype="multipart/form-data">
        <input type="hidden" id="hdnDoImport" runat="server" />
        <input type="hidden" id="hdnPreview" runat="server" />
        <input type="hidden" id="hdnSysMsg" runat="server" />
        <input type="hidden" id="hdnUpdateGUID" runat="server" />
        <input type="hidden" id="hdnMappingFields" runat="server" />
        <input type="hidden" id="hdnExcelFilename" runat="server" />
        <div class="panel">
            <p class="headingText">Import contacts</p>
            <table class="table">
                <tr><td>Excel file</td><td><input type="file" id="txtFilename" runat="server" /></td>
                    <td>Sheet</td><td><input type="text" id="txtSheetName" runat="server" value="Sheet1" />
                    <input type="button" class="btn btn-primary" value="Preview" onclick="cmdPreview();" /></td></tr>
                <tr><td>Import as</td><td><asp:ListBox ID="lstImportAs" runat="server" Rows="4" /></td>
                    <td>Look up via</td><td><asp:ListBox ID="lstLookupVia" runat="server" Rows="4" /></td></tr>
                <tr><td><label for="chkUnmanagedContacts">Unmanaged contacts</label> <input type="checkbox" id="chkUnmanagedContacts" runat="server" /></td>
                    <td><asp:CheckBox ID="cboxTestOnly" runat="server" Text="Test only" /></td><td></td><td></td></tr>
            </table>
            <asp:Label ID="lblSysMsg" runat="server" />
            <asp:GridView ID="gvExcelSheet" runat="server" CssClass="table" AutoGenerateColumns="true" />
            <p class="headingText">Columns</p>
            <asp:GridView ID="gvMapping" runat="server" CssClass="table" AutoGenerateColumns="false">
                <Columns>
                    <asp:TemplateField HeaderText="Excel column"><ItemTemplate><input type="hidden" id="hdnSource" runat="server" /><%# Server.HtmlEncode("" & Eval("Source")) %></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField HeaderText="Goes to"><ItemTemplate><asp:DropDownList ID="lstDestination" runat="server" /></ItemTemplate></asp:TemplateField>
                </Columns>
            </asp:GridView>
            <p class="headingText">Mappings</p>
            <asp:GridView ID="gvMappingFiles" runat="server" CssClass="table" AutoGenerateColumns="false">
                <Columns>
                    <asp:BoundField DataField="Filename" HeaderText="Name" />
                    <asp:BoundField DataField="DateEntered" HeaderText="Made" />
                    <asp:BoundField DataField="LastUpdated" HeaderText="Changed" />
                </Columns>
            </asp:GridView>
            Mapping <input type="text" id="txtMapFilename" runat="server" />
            <input type="button" id="btnLoadMapping" runat="server" class="btn" value="Load mapping" onclick="cmdLoadMapping();" />
            <input type="button" id="btnSaveMapping" runat="server" class="btn" value="Save mapping" onclick="cmdSaveMapping();" />
            <br />
            <input type="button" id="btnViewLog" runat="server" class="btn" value="View log" onclick="cmdViewLog();" />
            <input type="button" id="btnImport" runat="server" class="btn btn-primary" value="Import" onclick="cmdImport();" />
        </div>
    </form>
</body>
</html>
