<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="attachments.aspx.vb" Inherits="BelroLor.attachments" EnableEventValidation="false" %>
<%-- A record's or an update's files (?pagemode&actioncount&recordid&recordtypeid&updateguid): pagemode 0 lists them
     with a delete button, 1 offers earlier files to add to the update, 2 a plain list. Each file opens through
     getattachment.aspx. A delete/add posts the fields updateguid, actioncount, seqnum, recordid, recordtypeid. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Attachments</title>
    <script type="text/javascript">
        function query(strName) {
            var m = new RegExp("[?&]" + strName + "=([^&]*)", "i").exec(window.location.search);
            return m ? decodeURIComponent(m[1]) : "";
        }
        function postFile(strActionCount, strSeqNum) {
            var f = document.Form1;
            f.actioncount.value = strActionCount;
            f.seqnum.value = strSeqNum;
            f.submit();
        }
        function cmdDelAttachment(strActionCount, strSeqNum) { if (confirm("Delete this file?")) postFile(strActionCount, strSeqNum); }
        function cmdAddExisting(strActionCount, strSeqNum) { postFile(strActionCount, strSeqNum); }
        function cmdGotoAuditEntry(strRecordTypeID, strActionCount) {
            window.open("action_details.aspx?callid=" + document.Form1.recordid.value + "&actioncount=" + strActionCount, "_blank", "width=800,height=600");
        }
        function cmdCheckExtension(e) { return true; }
        function cmdRecordClick(row) { }
        function cmdRecordDblClick(row) { var a = row.getElementsByTagName("a"); if (a.length > 0) window.open(a[0].href, "_blank"); }
        function init() {
            var f = document.Form1;
            if (f.recordid.value == "") {
                f.recordid.value = query("recordid");
                f.recordtypeid.value = query("recordtypeid");
                f.updateguid.value = query("updateguid");
            }
        }
    </script>
</head>
<body onload="init();">
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnPageMode" runat="server" />
        <input type="hidden" name="updateguid" value="<%= Server.HtmlEncode("" & Request("updateguid")) %>" />
        <input type="hidden" name="actioncount" value="0" />
        <input type="hidden" name="seqnum" value="0" />
        <input type="hidden" name="recordid" value="<%= Server.HtmlEncode("" & Request("recordid")) %>" />
        <input type="hidden" name="recordtypeid" value="<%= Server.HtmlEncode("" & Request("recordtypeid")) %>" />
        <asp:DataGrid ID="dgAttachments" runat="server" EnableViewState="false" AutoGenerateColumns="false" OnItemDataBound="CheckAttachment" CssClass="grid" GridLines="None" CellPadding="2" ShowHeader="false">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="dateEntered" runat="server" /> <input type="button" id="btnGotoAuditEntry" runat="server" value="Entry" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><input type="button" id="btnAddExisting" runat="server" value="Add" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><input type="button" id="btnDelete" runat="server" value="Delete" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><a href="getattachment.aspx?siteid=<%# Eval("SiteID") %>&amp;recordtypeid=<%# Eval("RecordTypeID") %>&amp;actioncount=<%# Eval("ActionCount") %>&amp;seqnum=<%# Eval("SeqNum") %>" target="_blank"><%# Server.HtmlEncode("" & Eval("FileName")) %></a></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><%# Eval("FileSize") %> bytes</ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Literal ID="ltAttachmentList" runat="server" />
        <asp:Label ID="test" runat="server" Visible="false" />
    </form>
</body>
</html>
