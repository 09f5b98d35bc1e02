<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Correspondences.aspx.vb" Inherits="BelroLor.Correspondences" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Correspondence</title>
    <script type="text/javascript">
        // The correspondence of a contact, organisation or function. A click picks a row (hdnCorrespondenceID);
        // its commands post hdnFlagID (flag colour, 0 clears), hdnIsUnRead (1/0) or hdnResend (1: sent again by
        // 008); hdnDelete 1 deletes the ticked rows; paging hdnDir -1/+1, sort hdnSortBy (negative descending).
        var objRow = null;
        function CmdPage(intDir) { document.Form1.hdnDir.value = intDir; document.Form1.submit(); }
        function CmdSort(intSortBy) { document.Form1.hdnSortBy.value = intSortBy; document.Form1.submit(); }
        function CmdRecordClick(o) { if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff"; }
        function CmdViewRecord(strID) { document.Form1.hdnCorrespondenceID.value = strID; }
        function goContext(o, strID) { CmdRecordClick(o); CmdViewRecord(strID); }
        function CmdViewCorrespondence(strID) { window.open("view.aspx?mode=1&correspondenceid=" + strID, "_blank", "width=800,height=600"); }
        function CmdNew() {
            var f = document.Form1;
            window.open("ManageCorrespondence.aspx?ContactID=" + f.hdnContactID.value + "&OrganizationID=" + f.hdnOrganizationID.value, "_blank", "width=800,height=700");
        }
        function CmdCommand(strField, strValue) {
            var f = document.Form1;
            if (f.hdnCorrespondenceID.value == "") { alert("Please select a record."); return; }
            f[strField].value = strValue;
            f.submit();
        }
        function CmdDelete() {
            if (!confirm("Delete the ticked records?")) return;
            document.Form1.hdnDelete.value = "1";
            document.Form1.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnGroupOwnerID" runat="server" />
        <input type="hidden" id="hdnDelete" runat="server" />
        <input type="hidden" id="hdnSortBy" runat="server" />
        <input type="hidden" id="hdnMaxPages" runat="server" value="1" />
        <input type="hidden" id="hdnDir" runat="server" value="0" />
        <input type="hidden" id="hdnContactID" runat="server" />
        <input type="hidden" id="hdnOrganizationID" runat="server" />
        <input type="hidden" id="hdnFunctionID" runat="server" />
        <input type="hidden" id="hdnParentTypeID" runat="server" />
        <input type="hidden" id="hdnCorrespondenceID" runat="server" />
        <input type="hidden" id="hdnFlagID" runat="server" />
        <input type="hidden" id="hdnIsUnRead" runat="server" />
        <input type="hidden" id="hdnResend" runat="server" />
        <input type="hidden" id="hdnActiveRow" runat="server" />
        <input type="hidden" id="hdnKeywords" runat="server" />
        <input type="hidden" id="hdnUsing" runat="server" />
        <input type="hidden" id="hdnSearchWithin" runat="server" />
        <input type="hidden" id="hdnDateField" runat="server" />
        <input type="hidden" id="hdnSDate" runat="server" />
        <input type="hidden" id="hdnEDate" runat="server" />
        <input type="hidden" id="hdnCategory1" runat="server" />
        <input type="hidden" id="hdnVSRSEnabled" runat="server" />
        <input type="hidden" id="hdnBelroLorURL" runat="server" />
        <table id="Table1" runat="server"><tr><td>
            <input type="button" value="New" onclick="CmdNew();" />
            <input type="button" value="Send again" onclick="CmdCommand('hdnResend', '1');" />
            <input type="button" value="Mark unread" onclick="CmdCommand('hdnIsUnRead', '1');" />
            <input type="button" value="Mark read" onclick="CmdCommand('hdnIsUnRead', '0');" />
            <input type="button" value="Flag" onclick="CmdCommand('hdnFlagID', '1');" />
            <input type="button" value="Clear flag" onclick="CmdCommand('hdnFlagID', '0');" />
            <label><input type="radio" id="radAllMail" runat="server" name="radMail" checked="true" onclick="document.Form1.submit();" /> All</label>
            <label><input type="radio" id="radMailIn" runat="server" name="radMail" onclick="document.Form1.submit();" /> In</label>
            <label><input type="radio" id="radMailOut" runat="server" name="radMail" onclick="document.Form1.submit();" /> Out</label>
        </td></tr></table>
        <table id="tblPager" runat="server"><tr><td>
            <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="CmdPage(-1);" />
            Page <select id="lstPageNum" runat="server" onchange="CmdPage(0);"></select>
            <input type="button" id="btnNext" runat="server" value="&gt;" onclick="CmdPage(1);" />
            <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
            (<asp:Label ID="lblNumRecords" runat="server" /> records)
        </td></tr></table>
        <asp:GridView ID="gvCorrespondences" runat="server" AutoGenerateColumns="false" GridLines="None">
            <Columns>
                <asp:TemplateField><ItemTemplate><asp:Image ID="imgEmail" runat="server" ImageUrl="images/spacer.gif" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Image ID="imgAttach" runat="server" ImageUrl="images/spacer.gif" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Image ID="imgFlag" runat="server" ImageUrl="images/spacer.gif" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblSubject" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblFullName" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblName1" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblCorrespondenceAction" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblCorrespondenceCategory" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblDateEntered" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblLastUpdated" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:CheckBox ID="chkDelete" runat="server" /><input type="hidden" id="hdnCorrespondenceID" runat="server" /></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
        <asp:Label ID="lblSysMsg" runat="server" Text="No correspondence." />
    </form>
</body>
</html>
