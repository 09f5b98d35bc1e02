<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage-custom-tab.aspx.vb" Inherits="BelroLor.manage_custom_tab" EnableEventValidation="false" ValidateRequest="false" %>
<%-- Custom tabs and fields of CRM accounts (type 1) and contacts (type 2) (?cid&typeid&tabid opens one;
     administrators only). The tab's fields are kept here as JSON objects (ltJSON); Save posts each one as
     hdnData_001.. with their count in hdnMaxNumControls and hdnSaveMe=1. A field can take its choices from a
     lookup list registered in tbl_SystemTables (lstFSource, refreshed in the update panel). Remove posts
     hdnDeleteMe = "0,ControlID,TypeID,TabID". Field types: 1 text box, 2 text area, 3 drop-down list,
     4 radio buttons, 5 check box (data type -2 makes it a heading). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Custom tabs</title>
    <%-- The server's values in a script of their own: in a script that holds a server control as well, the
         host's parser reads the script's text as markup (from "i <" on) and garbles it. --%>
    <script type="text/javascript">
        var gFields = [<asp:Literal ID="ltJSON" runat="server" />];
    </script>
    <script type="text/javascript">
        var gActive = -1, gRow = null;

        function CmdRecordClick(row) { }
        function CmdRowSelect(intCID, intTypeID, intTabID) { gRow = [intCID, intTypeID, intTabID]; }
        function CmdEdit() { if (gRow) window.location = "manage-custom-tab.aspx?cid=" + gRow[0] + "&typeid=" + gRow[1] + "&tabid=" + gRow[2]; }
        function CmdDelete() {
            if (gRow && confirm("Remove this tab and its fields?")) {
                document.form1.hdnDeleteMe.value = "0," + gRow.join(",");
                document.form1.submit();
            }
        }
        function CmdNew() { window.location = "manage-custom-tab.aspx"; }

        // Shows the tab's fields; a field chosen is loaded into the field form.
        function showFields() {
            var tb = document.getElementById("tbFields");
            while (tb.firstChild) tb.removeChild(tb.firstChild);
            for (var i = 0; i < gFields.length; i++) {
                var f = gFields[i], row = tb.insertRow(-1);
                row.onclick = (function (n) { return function () { editField(n); }; })(i);
                row.insertCell(-1).textContent = f.SeqNo || i + 1;
                row.insertCell(-1).textContent = f.Name;
                row.insertCell(-1).textContent = f.Label;
                row.insertCell(-1).textContent = f.FieldType;
                var link = document.createElement("a");
                link.href = "javascript:removeField(" + i + ");";
                link.textContent = "Remove";
                row.insertCell(-1).appendChild(link);
            }
        }
        function editField(i) {
            var f = gFields[i], d = document.form1;
            gActive = i;
            d.txtFName.value = f.Name; d.txtFLabel.value = f.Label; d.lstFType.value = f.FieldType; d.lstDType.value = f.DataType;
            d.txtFChoices.value = f.DataChoices || ""; d.txtFMax.value = f.MaxChars || "";
            d.hdnActiveJSONData.value = JSON.stringify(f);
        }
        function removeField(i) { gFields.splice(i, 1); gActive = -1; showFields(); }
        // Adds the field form as a new field, or puts it back into the chosen one.
        function applyField() {
            var d = document.form1;
            var f = gActive >= 0 ? gFields[gActive] : { FieldID: -1, SeqNo: gFields.length + 1, MinChars: 0, CssStyle: "", DataSource: "", DataMember: "", DataValue: "" };
            f.Name = d.txtFName.value; f.Label = d.txtFLabel.value; f.FieldType = parseInt(d.lstFType.value, 10); f.DataType = parseInt(d.lstDType.value, 10);
            f.DataChoices = d.txtFChoices.value; f.MaxChars = parseInt(d.txtFMax.value, 10) || 0;
            if (gActive < 0) gFields.push(f);
            gActive = -1;
            showFields();
        }
        // The update panel's lookup answer: the active field takes the list it names.
        function updateData(strJSON) {
            var f = JSON.parse(strJSON);
            if (gActive >= 0) { gFields[gActive].DataSource = f.DataSource; gFields[gActive].DataMember = f.DataMember; gFields[gActive].DataValue = f.DataValue; }
        }
        function cmdSave() {
            var d = document.form1, holder = document.getElementById("divData");
            holder.innerHTML = "";
            for (var i = 0; i < gFields.length; i++) {
                var h = document.createElement("input");
                h.type = "hidden";
                h.name = "hdnData_" + ("00" + (i + 1)).slice(-3);
                gFields[i].SeqNo = i + 1;
                h.value = JSON.stringify(gFields[i]);
                holder.appendChild(h);
            }
            d.hdnMaxNumControls.value = gFields.length;
            d.hdnSaveMe.value = "1";
            d.submit();
        }
        function init() {
            var d = document.form1;
            if (d.hdnTabID.value != "" && d.hdnTabID.value != "-1") {
                var found = false;
                for (var i = 0; i < d.lstTabID.options.length; i++) if (d.lstTabID.options[i].value == d.hdnTabID.value) { d.lstTabID.selectedIndex = i; found = true; }
                if (!found) { d.lstTabID.options[d.lstTabID.options.length] = new Option("Tab " + d.hdnTabID.value, d.hdnTabID.value); d.lstTabID.selectedIndex = d.lstTabID.options.length - 1; }
            }
            showFields();
        }
    </script>
</head>
<body onload="init();">
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <input type="hidden" id="hdnSaveMe" runat="server" />
        <input type="hidden" id="hdnDeleteMe" runat="server" />
        <input type="hidden" id="hdnControlID" runat="server" value="-1" />
        <input type="hidden" id="hdnTabID" runat="server" value="-1" />
        <input type="hidden" id="hdnTypeID" runat="server" value="-1" />
        <input type="hidden" id="hdnMaxNumControls" runat="server" value="0" />
        <input type="hidden" id="hdnActiveJSONData" runat="server" />
        <div id="divData"></div>
        <div class="panel">
            <p class="headingText">Custom tabs</p>
            <asp:GridView ID="gvCustomTabs" runat="server" AutoGenerateColumns="false" CssClass="table">
                <Columns>
                    <asp:TemplateField HeaderText="For"><ItemTemplate><asp:Label ID="lblTabType" runat="server" /></ItemTemplate></asp:TemplateField>
                    <asp:BoundField DataField="TabID" HeaderText="Tab" />
                    <asp:BoundField DataField="TabName" HeaderText="Label" />
                    <asp:BoundField DataField="TabBodyName" HeaderText="Title" />
                    <asp:BoundField DataField="TabStatus" HeaderText="Status" />
                </Columns>
            </asp:GridView>
            <input type="button" class="btn" value="New tab" onclick="CmdNew();" />
            <input type="button" class="btn" value="Edit" onclick="CmdEdit();" />
            <input type="button" class="btn" value="Remove" onclick="CmdDelete();" />
        </div>
        <div class="panel">
            <table id="tblDesigner" runat="server" class="table">
                <tr><td>For</td><td><select id="lstTabType" runat="server" class="form-control"></select></td>
                    <td>Tab</td><td><select id="lstTabID" runat="server" class="form-control"><option value="-1">New tab</option></select></td></tr>
                <tr><td>Label</td><td><input type="text" id="txtTabLabel" runat="server" class="form-control" /></td>
                    <td>Title</td><td><input type="text" id="txtTabTitle" runat="server" class="form-control" /></td></tr>
                <tr><td>Columns</td><td><select id="lstColumns" runat="server" class="form-control"><option value="1">1</option><option value="2">2</option><option value="3">3</option></select></td>
                    <td>Active</td><td><input type="checkbox" id="chkTabStatus" runat="server" /></td></tr>
            </table>
            <p class="headingText">Fields</p>
            <table class="table"><thead><tr><th>#</th><th>Name</th><th>Label</th><th>Type</th><th></th></tr></thead><tbody id="tbFields"></tbody></table>
            <table class="table">
                <tr><td>Name</td><td><input type="text" name="txtFName" class="form-control" /></td>
                    <td>Label</td><td><input type="text" name="txtFLabel" class="form-control" /></td></tr>
                <tr><td>Type</td><td><select id="lstFType" runat="server" class="form-control"><option value="1">Text box</option><option value="2">Text area</option><option value="3">Drop-down list</option><option value="4">Radio buttons</option><option value="5">Check box</option></select></td>
                    <td>Data</td><td><select id="lstDType" runat="server" class="form-control"><option value="0">Value</option><option value="-2">Heading</option></select></td></tr>
                <tr><td>Choices (a;b;c)</td><td><input type="text" name="txtFChoices" class="form-control" /></td>
                    <td>Most characters</td><td><input type="text" name="txtFMax" class="form-control" /></td></tr>
            </table>
            <asp:UpdatePanel ID="UpdatePanel1" runat="server">
                <ContentTemplate>
                    Choices from the list <asp:DropDownList ID="lstFSource" runat="server" AutoPostBack="true" />
                    <select id="lstFSMember" runat="server"></select> <select id="lstFSValue" runat="server"></select>
                    <asp:Label ID="dsNotes" runat="server" />
                </ContentTemplate>
            </asp:UpdatePanel>
            <asp:UpdateProgress ID="UpdateProgress1" runat="server"><ProgressTemplate>Loading...</ProgressTemplate></asp:UpdateProgress>
            <input type="button" class="btn" value="Add / update field" onclick="applyField();" />
            <input type="button" class="btn btn-primary" value="Save tab" onclick="cmdSave();" />
        </div>
    </form>
</body>
</html>
