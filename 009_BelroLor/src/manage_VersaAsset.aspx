<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_VersaAsset.aspx.vb" Inherits="BelroLor.manage_VersaAsset" %>
<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls" Assembly="BelroLor" %>
<%-- One VersaAssets asset (module 5; the database VersaAssetsDSN names), ?assetid=N (?assettypeid=M: a new one of
     that type; ?mode=1&assetid=N: a copy): its details with its type's module control (divAssetModule), purchase,
     warranty and lease, the person it is assigned to, notes and the records it supports (SupportFrame:
     Record_VersaAssets.aspx). OK saves and closes (hdnSaveMode 2), Apply saves and stays (1). --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Asset</title>
    <script type="text/javascript">
        // A date typed in the region's short format (-1/1: month first, else day first); a wrong one is cleared.
        function ValidateDate(fld, intRegion, intMode) {
            var v = fld.value.replace(/^\s+|\s+$/g, "");
            if (v == "") return true;
            var m = /^(\d{1,2})[\/.-](\d{1,2})[\/.-](\d{2,4})/.exec(v), ok = false;
            if (m) {
                var d = +m[1], mo = +m[2], y = +m[3];
                if (intRegion == -1 || intRegion == 1) { d = +m[2]; mo = +m[1]; }
                if (y < 100) y += 2000;
                var dt = new Date(y, mo - 1, d);
                ok = dt.getFullYear() == y && dt.getMonth() == mo - 1 && dt.getDate() == d;
            }
            if (!ok) { alert("'" + v + "' is not a date."); fld.value = ""; return false; }
            return true;
        }
        // Amounts: digits, the decimal point, the group separator and a minus sign only.
        function Check_Nums1(e) {
            var c = e.which || e.keyCode;
            if (c < 32) return true;
            return /[0-9.,\-]/.test(String.fromCharCode(c));
        }
        function cmdSave(intMode) { document.getElementById("hdnSaveMode").value = intMode; document.Form1.submit(); }
        function cmdCancel() { window.close(); }
        function init() {
            var n = document.getElementById("txtAssetID").value;
            if (n != "" && n != "0") document.getElementById("SupportFrame").src = "Record_VersaAssets.aspx?assetid=" + n;
        }
        function cmdNotification() { document.getElementById("hdnWarrantyNotification").value = "1"; }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnSaveMode" runat="server" />
        <input type="hidden" id="txtAssetID" runat="server" />
        <input type="hidden" id="txtAssetPID" runat="server" />
        <input type="hidden" id="txtSMSID" runat="server" />
        <input type="hidden" id="txtModuleTypeID" runat="server" />
        <input type="hidden" id="txtTempAttID" runat="server" />
        <input type="hidden" id="hdnRegionID" runat="server" />
        <input type="hidden" id="hdnWarrantyNotification" runat="server" />
        <input type="hidden" id="hdnWarrantyNotificationTemplateID" runat="server" />
        <input type="hidden" id="txtCompanyID" runat="server" />
        <input type="hidden" id="txtContactID" runat="server" />
        <input type="hidden" id="txtCompanyIDGUID" runat="server" />
        <input type="hidden" id="txtContactIDGUID" runat="server" />
        <div class="panel">
            <p class="headingText"><asp:Literal ID="LiteralTitle" runat="server" /></p>
            <table class="table">
                <tr><td>Asset Display ID</td><td><asp:TextBox ID="txtAssetDisplayID" runat="server" /></td><td>Manufacturer</td><td><select id="lstManufacturer" runat="server"></select></td></tr>
                <tr><td>Asset Type</td><td><select id="lstAssetType" runat="server"></select></td><td>Asset Status</td><td><select id="lstAssetStatus" runat="server"></select></td></tr>
                <tr><td>Serial Number</td><td><asp:TextBox ID="txtSerialNumber" runat="server" /></td><td>Quantity</td><td><select id="lstQuantity" runat="server"></select></td></tr>
                <tr><td>Model</td><td><asp:TextBox ID="txtModel" runat="server" /></td><td>Asset Tag</td><td><asp:TextBox ID="txtAssetTag" runat="server" /></td></tr>
                <tr><td>Computer Name</td><td><asp:TextBox ID="txtComputerName" runat="server" /></td><td>Is Computer</td><td><asp:CheckBox ID="chkIsComputer" runat="server" /></td></tr>
                <tr><td>Asset Location</td><td><asp:TextBox ID="txtAssetLocation" runat="server" /></td><td>Configuration</td><td><asp:TextBox ID="txtConfiguration" runat="server" /></td></tr>
                <tr><td>Purchase Date</td><td><asp:TextBox ID="txtPurchaseDate" runat="server" /></td><td>Supplier</td><td><asp:DropDownList ID="lstSupplier" runat="server" /></td></tr>
                <tr><td>Purchase Price</td><td><asp:TextBox ID="txtPurchasePrice" runat="server" /></td><td>Purchase Invoice</td><td><asp:TextBox ID="txtPurchaseInvoice" runat="server" /></td></tr>
                <tr><td>Sale Date</td><td><asp:TextBox ID="txtSaleDate" runat="server" /></td><td>Sold To</td><td><asp:DropDownList ID="lstSoldTo" runat="server" /></td></tr>
                <tr><td>Sale Price</td><td><asp:TextBox ID="txtSalePrice" runat="server" /></td><td>Sale Invoice</td><td><asp:TextBox ID="txtSaleInvoice" runat="server" /></td></tr>
                <tr><td>Current Value</td><td><asp:TextBox ID="txtCurrentValue" runat="server" /></td><td>Total Service Cost</td><td><asp:TextBox ID="txtTotalServiceCost" runat="server" /></td></tr>
                <tr><td>Total Depreciation</td><td><asp:TextBox ID="txtTotalDepreciation" runat="server" /></td><td>Leased From</td><td><asp:TextBox ID="txtLeasedFrom" runat="server" /></td></tr>
                <tr><td>Lease Schedule</td><td><asp:TextBox ID="txtLeaseSchedule" runat="server" /></td><td>Lease Start Date</td><td><asp:TextBox ID="txtLeaseStartDate" runat="server" /></td></tr>
                <tr><td>Lease Expiry Date</td><td><asp:TextBox ID="txtLeaseExpiryDate" runat="server" /></td><td>Warranty Type</td><td><select id="lstWarrantyType" runat="server"></select></td></tr>
                <tr><td>Warranty</td><td><input type="checkbox" id="cboxWarranty" runat="server" /></td><td>Warranty Start</td><td><asp:TextBox ID="txtWarrantyStart" runat="server" /></td></tr>
                <tr><td>Warranty Expiry</td><td><asp:TextBox ID="txtWarrantyExpiry" runat="server" /></td><td>Warranty Details</td><td><asp:TextBox ID="txtWarrantyDetails" runat="server" /></td></tr>
                <tr><td>Title</td><td><asp:DropDownList ID="lstTitle" runat="server" /></td><td>Company</td><td><asp:TextBox ID="txtCompany" runat="server" /></td></tr>
                <tr><td>First</td><td><asp:TextBox ID="txtFirst" runat="server" /></td><td>Position</td><td><asp:TextBox ID="txtPosition" runat="server" /></td></tr>
                <tr><td>Middle</td><td><asp:TextBox ID="txtMiddle" runat="server" /></td><td>Cust Label1</td><td><asp:Label ID="lblCustLabel1" runat="server" /></td></tr>
                <tr><td>Division</td><td><asp:TextBox ID="txtDivision" runat="server" /></td><td>Last</td><td><asp:TextBox ID="txtLast" runat="server" /></td></tr>
                <tr><td>Cust Label2</td><td><asp:Label ID="lblCustLabel2" runat="server" /></td><td>Department</td><td><asp:TextBox ID="txtDepartment" runat="server" /></td></tr>
                <tr><td>Known As</td><td><asp:TextBox ID="txtKnownAs" runat="server" /></td><td>Cust Label3</td><td><asp:Label ID="lblCustLabel3" runat="server" /></td></tr>
                <tr><td>Location</td><td><asp:TextBox ID="txtLocation" runat="server" /></td><td>Phone</td><td><asp:TextBox ID="txtPhone" runat="server" /></td></tr>
                <tr><td>Extension</td><td><asp:TextBox ID="txtExtension" runat="server" /></td><td>Fax</td><td><asp:TextBox ID="txtFax" runat="server" /></td></tr>
                <tr><td>Mobile</td><td><asp:TextBox ID="txtMobile" runat="server" /></td><td>Email</td><td><asp:TextBox ID="txtEmail" runat="server" /></td></tr>
            </table>
            <div id="divAssetModule" runat="server"></div>
            <input type="button" id="btnNotification" runat="server" class="btn" value="Warranty notification" onclick="cmdNotification();" />
            <p>Notes</p><asp:TextBox ID="txtNotes" runat="server" TextMode="MultiLine" Rows="6" Width="100%" />
            <bl:HtmlIframe runat="server" id="SupportFrame" width="100%" height="300" />

            <input type="button" id="btnOK" runat="server" class="btn btn-primary" value="OK" onclick="cmdSave(2);" />
            <input type="button" id="btnApply" runat="server" class="btn" value="Apply" onclick="cmdSave(1);" />
            <input type="button" id="btnCancel" runat="server" class="btn" value="Cancel" onclick="cmdCancel();" />
        </div>
    </form>
</body>
</html>
