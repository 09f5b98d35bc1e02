<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="sheetmain.aspx.vb" Inherits="BelroLor.versaSheetMain" ValidateRequest="false" %>
<%-- A sheet of a record (module 11; ?recordid&recordtypeid&organizationid&contactid&sheetid&instanceid&seqnum, or a new
     one from ?reqtemplateid): its XML is read and saved through ixvadorSheetWebService.asmx (GetSheetXML / SaveSheetXML;
     a template's GetSheetTemplateXML / SaveSheetTemplateXML). A new sheet shows the template bar (Open Template from
     sheettemplatelist.aspx, Save as Template); a saved one the sheet's bar. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Sheet</title>
    <script type="text/javascript">
        function f() { return document.form1; }
        function call(strMethod, oParams) {
            var a = [];
            for (var k in oParams) a.push(k + "=" + encodeURIComponent(oParams[k]));
            var req = new XMLHttpRequest();
            req.open("POST", "ixvadorSheetWebService.asmx/" + strMethod, false);
            req.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
            req.send(a.join("&"));
            var x = req.responseXML;
            return x && x.documentElement ? x.documentElement.textContent : "";
        }
        function sheet() { return document.getElementById("txtSheet"); }
        function init() {
            if (f().hdnSheetID.value != "0")
                sheet().value = call("GetSheetXML", { RecordID: f().hdnRecordID.value, RecordTypeID: f().hdnRecordTypeID.value, OrganizationID: f().hdnOrganizationID.value,
                    ContactID: f().hdnContactID.value, SheetID: f().hdnSheetID.value, InstanceID: f().hdnInstanceID.value });
            else if (f().hdnTemplateID.value != "0") cmdTemplateSelected(f().hdnTemplateID.value, f().hdnTemplateName.value);
            document.getElementById("txtSheetName").value = f().hdnSheetName.value || f().hdnTemplateName.value;
        }
        function cmdSave() {
            var r = call("SaveSheetXML", { UserID: f().hdnUserID.value, RecordID: f().hdnRecordID.value, RecordTypeID: f().hdnRecordTypeID.value,
                OrganizationID: f().hdnOrganizationID.value, ContactID: f().hdnContactID.value, SheetID: f().hdnSheetID.value, InstanceID: f().hdnInstanceID.value,
                SheetName: document.getElementById("txtSheetName").value, XMLData: sheet().value });
            if (r == "0") alert("The sheet is not on this record: add it from the record's sheets first."); else if (!/^\d+$/.test(r)) alert(r);
            try { if (window.opener) window.opener.location.reload(); } catch (e) { }
        }
        function cmdOpenTemplate() { window.open("sheettemplatelist.aspx?alpha=27", "_blank", "width=500,height=400"); }
        function cmdTemplateSelected(intID, strName) {
            f().hdnTemplateID.value = intID; f().hdnTemplateName.value = strName;
            sheet().value = call("GetSheetTemplateXML", { SheetTemplateID: intID });
        }
        function cmdSaveTemplate(blnAs) {
            var strName = blnAs ? prompt("Template name", f().hdnTemplateName.value) : f().hdnTemplateName.value;
            if (!strName) return;
            var r = call("SaveSheetTemplateXML", { SheetTemplateID: blnAs ? 0 : f().hdnTemplateID.value, UserID: f().hdnUserID.value, SheetTemplateName: strName, XMLData: sheet().value });
            if (/^\d+$/.test(r)) { f().hdnTemplateID.value = r; f().hdnTemplateName.value = strName; } else if (r != "") alert(r);
        }
    </script>
</head>
<body onload="init();">
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <input type="hidden" id="hdnUserID" runat="server" />
        <input type="hidden" id="hdnRecordID" runat="server" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" />
        <input type="hidden" id="hdnOrganizationID" runat="server" />
        <input type="hidden" id="hdnContactID" runat="server" />
        <input type="hidden" id="hdnSeqNum" runat="server" />
        <input type="hidden" id="hdnTemplateID" runat="server" />
        <input type="hidden" id="hdnTemplateName" runat="server" />
        <input type="hidden" id="hdnSheetID" runat="server" />
        <input type="hidden" id="hdnSheetName" runat="server" />
        <input type="hidden" id="hdnInstanceID" runat="server" />
        <asp:PlaceHolder ID="plc1" runat="server" />
        <div id="buttonbarTemplates" runat="server">
            <div id="divOpenTemplate" runat="server" style="display: inline"><input type="button" class="btn" value="Open Template" onclick="cmdOpenTemplate();" /></div>
            <div id="divSaveTemplate" runat="server" style="display: inline"><input type="button" class="btn" value="Save Template" onclick="cmdSaveTemplate(false);" /></div>
            <div id="divSaveTemplateAs" runat="server" style="display: inline"><input type="button" class="btn" value="Save as Template" onclick="cmdSaveTemplate(true);" /></div>
            <input type="button" class="btn" value="Save Sheet" onclick="cmdSave();" />
        </div>
        <div id="divbuttonbar" runat="server">
            <input type="button" class="btn" value="Save" onclick="cmdSave();" />
            <input type="button" class="btn" value="Close" onclick="window.close();" />
        </div>
        <p>Name <input type="text" id="txtSheetName" size="40" /></p>
        <textarea id="txtSheet" rows="25" style="width: 100%; font-family: monospace"></textarea>
    </form>
</body>
</html>
