<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="manage_asset.aspx.vb" Inherits="BelroLor.manage_asset" %>
<%@ Register TagPrefix="bl" Namespace="System.Web.UI.HtmlControls" Assembly="BelroLor" %>
<%-- One asset of the register (module 5), ?assetid=N (none: a new asset): its details, purchase and sale, warranty
     and lease, the person it is assigned to, notes, and the calls it is on (Call_Assets.aspx). OK saves
     (administrators and asset managers) and closes the window. --%>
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
        function cmdOK() { document.getElementById("btnOK").disabled = true; document.Form1.submit(); }
        function cmdCancel() { window.close(); }
        function cmdTab(n) {
            for (var i = 1; i <= 5; i++) document.getElementById("Tab" + i).style.display = (i == n ? "" : "none");
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtAssetID" runat="server" />
        <input type="hidden" id="txtAssetPID" runat="server" />
        <input type="hidden" id="txtSupplierID" runat="server" />
        <input type="hidden" id="txtSoldToID" runat="server" />
        <input type="hidden" id="txtCompanyID" runat="server" />
        <input type="hidden" id="txtContactID" runat="server" />
        <input type="hidden" id="txtCompanyIDGUID" runat="server" />
        <input type="hidden" id="txtContactIDGUID" runat="server" />
        <div class="panel">
            <p class="headingText"><asp:Literal ID="LiteralTitle" runat="server" /></p>
            <div>
                <a href="javascript:cmdTab(1);">Asset</a> | <a href="javascript:cmdTab(2);">Purchase</a> |
                <a href="javascript:cmdTab(3);">Assigned to</a> | <a href="javascript:cmdTab(4);">Notes</a> |
                <a href="javascript:cmdTab(5);">Calls</a>
            </div>
            <div id="Tab1">
                <table class="table">
                    <tr><td>Asset ID</td><td><asp:TextBox ID="txtAssetDisplayID" runat="server" MaxLength="255" /></td>
                        <td>Manufacturer</td><td><select id="lstManufacturer" runat="server"></select></td></tr>
                    <tr><td>Type</td><td><select id="lstAssetType" runat="server"></select></td>
                        <td>Status</td><td><select id="lstAssetStatus" runat="server"></select></td></tr>
                    <tr><td><label for="cboxComputer">Computer</label></td><td><input type="checkbox" id="cboxComputer" runat="server" /></td>
                        <td>Computer name</td><td><asp:TextBox ID="txtComputerName" runat="server" /></td></tr>
                    <tr><td>Serial No.</td><td><asp:TextBox ID="txtSerialNumber" runat="server" /></td>
                        <td>Model</td><td><asp:TextBox ID="txtModel" runat="server" /></td></tr>
                    <tr><td>Asset tag</td><td><asp:TextBox ID="txtAssetTag" runat="server" /></td>
                        <td>Asset location</td><td><asp:TextBox ID="txtAssetLocation" runat="server" /></td></tr>
                    <tr><td>Configuration</td><td colspan="3"><asp:TextBox ID="txtConfiguration" runat="server" Width="100%" /></td></tr>
                </table>
            </div>
            <div id="Tab2" style="display:none">
                <table class="table">
                    <tr><td>Purchase date</td><td><asp:TextBox ID="txtPurchaseDate" runat="server" /></td>
                        <td>Supplier</td><td><select id="lstSupplier" runat="server"><option value=""></option></select></td></tr>
                    <tr><td>Purchase price</td><td><asp:TextBox ID="txtPurchasePrice" runat="server" /></td>
                        <td>Purchase invoice</td><td><asp:TextBox ID="txtPurchaseInvoice" runat="server" /></td></tr>
                    <tr><td>Sale date</td><td><asp:TextBox ID="txtSaleDate" runat="server" /></td>
                        <td>Sold to</td><td><select id="lstSoldTo" runat="server"><option value=""></option></select></td></tr>
                    <tr><td>Sale price</td><td><asp:TextBox ID="txtSalePrice" runat="server" /></td>
                        <td>Sale invoice</td><td><asp:TextBox ID="txtSaleInvoice" runat="server" /></td></tr>
                    <tr><td>Current value</td><td><asp:TextBox ID="txtCurrentValue" runat="server" /></td>
                        <td>Total service cost</td><td><asp:TextBox ID="txtTotalServiceCost" runat="server" /></td></tr>
                    <tr><td>Total depreciation</td><td><asp:TextBox ID="txtTotalDepreciation" runat="server" /></td><td></td><td></td></tr>
                    <tr><td>Leased from</td><td><asp:TextBox ID="txtLeasedFrom" runat="server" /></td>
                        <td>Lease schedule</td><td><asp:TextBox ID="txtLeaseSchedule" runat="server" /></td></tr>
                    <tr><td>Lease start</td><td><asp:TextBox ID="txtLeaseStartDate" runat="server" /></td>
                        <td>Lease expiry</td><td><asp:TextBox ID="txtLeaseExpiryDate" runat="server" /></td></tr>
                    <tr><td>Warranty type</td><td><select id="lstWarrantyType" runat="server"></select></td>
                        <td><label for="cboxWarranty">Under warranty</label></td><td><input type="checkbox" id="cboxWarranty" runat="server" /></td></tr>
                    <tr><td>Warranty start</td><td><asp:TextBox ID="txtWarrantyStart" runat="server" /></td>
                        <td>Warranty expiry</td><td><asp:TextBox ID="txtWarrantyExpiry" runat="server" /></td></tr>
                    <tr><td>Warranty details</td><td colspan="3"><asp:TextBox ID="txtWarrantyDetails" runat="server" TextMode="MultiLine" Rows="3" Width="100%" /></td></tr>
                </table>
            </div>
            <div id="Tab3" style="display:none">
                <table class="table">
                    <tr><td>Title</td><td><asp:DropDownList ID="lstTitle" runat="server" /></td>
                        <td>Company</td><td><asp:TextBox ID="txtCompany" runat="server" /></td></tr>
                    <tr><td>First name</td><td><asp:TextBox ID="txtFirst" runat="server" /></td>
                        <td>Position</td><td><asp:TextBox ID="txtPosition" runat="server" /></td></tr>
                    <tr><td>Middle name</td><td><asp:TextBox ID="txtMiddle" runat="server" /></td>
                        <td><asp:Label ID="lblCustLabel1" runat="server" /></td><td><asp:TextBox ID="txtDivision" runat="server" /></td></tr>
                    <tr><td>Surname</td><td><asp:TextBox ID="txtLast" runat="server" /></td>
                        <td><asp:Label ID="lblCustLabel2" runat="server" /></td><td><asp:TextBox ID="txtDepartment" runat="server" /></td></tr>
                    <tr><td>Known as</td><td><asp:TextBox ID="txtKnownAs" runat="server" /></td>
                        <td><asp:Label ID="lblCustLabel3" runat="server" /></td><td><asp:TextBox ID="txtLocation" runat="server" /></td></tr>
                    <tr><td>Phone</td><td><asp:TextBox ID="txtPhone" runat="server" /></td>
                        <td>Email</td><td><asp:TextBox ID="txtEmail" runat="server" /></td></tr>
                    <tr><td>Fax</td><td><asp:TextBox ID="txtFax" runat="server" /></td>
                        <td>Mobile</td><td><asp:TextBox ID="txtMobile" runat="server" /></td></tr>
                </table>
            </div>
            <div id="Tab4" style="display:none"><asp:TextBox ID="txtNotes" runat="server" TextMode="MultiLine" Rows="12" Width="100%" /></div>
            <div id="Tab5" style="display:none"><bl:HtmlIframe runat="server" id="CallFrame" width="100%" height="300" /></div>
            <input type="button" id="btnOK" runat="server" class="btn btn-primary" value="OK" onclick="cmdOK();" />
            <input type="button" id="btnCancel" runat="server" class="btn" value="Cancel" onclick="cmdCancel();" />
        </div>
    </form>
</body>
</html>
