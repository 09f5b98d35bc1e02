<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="documentexplorer.aspx.vb" Inherits="BelroLor.DocumentExplorer" EnableEventValidation="false" %>
<%-- The document library (?parentid=N folder, ?orderbyid=±n sort): folders and files of tbl_Documents, a page at a
     time. Double-click opens a folder or the file (GetDocument.aspx); New folder / Upload open their pop-ups.
     ?pagemode=1&recordid&recordtypeid&updateguid is the record mode: "Add" copies a file into the record's
     pending attachments (txtAddDocumentID). Delete (right-click) posts txtDocumentID. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Document library</title>
    <script type="text/javascript">
        function post() { document.Form1.submit(); }
        function cmdSort(n) { document.Form1.txtOrderByID.value = n; post(); }
        function cmdPage(intDir) { document.Form1.hdnDir.value = intDir; post(); }
        function cmdOpenFolder(strID) { var f = document.Form1; f.txtParentID.value = strID; f.lstPageNum.options[0].selected = true; post(); }
        function cmdUpFolder() { cmdOpenFolder(document.Form1.txtUpParentID.value); }
        function cmdNewFolder() { window.open("NewFolder.aspx?parentid=" + document.Form1.txtParentID.value, "_blank", "width=400,height=200"); }
        function cmdUploadDoc() { window.open("UploadDocument.aspx?parentid=" + document.Form1.txtParentID.value, "_blank", "width=500,height=200"); }
        var gSelID = "", gSelTypeID = "";
        function cmdRecordClick(row, strID, strTypeID) { gSelID = strID; gSelTypeID = strTypeID; }
        function cmdRecordDblClick(row, strID, strTypeID) {
            if (strTypeID == "1") cmdOpenFolder(strID); else window.open("GetDocument.aspx?documentid=" + strID, "_blank");
        }
        // Right-click: document_context.aspx as a menu at the pointer; its items call cmdContextMenu(1 open, 2 delete).
        function goContext(row, strID, strTypeID) {
            cmdRecordClick(row, strID, strTypeID);
            var e = window.event, m = document.getElementById("ifContext");
            m.style.left = (e ? e.pageX : 0) + "px"; m.style.top = (e ? e.pageY : 0) + "px";
            m.src = "document_context.aspx"; m.style.display = "block";
        }
        function cmdContextMenu(n) {
            document.getElementById("ifContext").style.display = "none";
            if (n == 1) cmdRecordDblClick(null, gSelID, gSelTypeID);
            else if (n == 2 && confirm("Delete this " + (gSelTypeID == "1" ? "folder" : "document") + "?")) { document.Form1.txtDocumentID.value = gSelID; post(); }
        }
        document.onclick = function () { var m = document.getElementById("ifContext"); if (m) m.style.display = "none"; };
        function cmdAddFromLibrary(strID, strTypeID) { document.Form1.txtAddDocumentID.value = strID; post(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnPageMode" runat="server" />
        <input type="hidden" id="recordid" runat="server" />
        <input type="hidden" id="recordtypeid" runat="server" />
        <input type="hidden" id="updateguid" runat="server" />
        <input type="hidden" id="txtAddDocumentID" runat="server" />
        <input type="hidden" id="txtDocumentID" runat="server" />
        <input type="hidden" id="txtUpParentID" runat="server" />
        <input type="hidden" id="txtParentID" runat="server" />
        <input type="hidden" id="txtOrderByID" runat="server" />
        <input type="hidden" id="txtMaxPages" runat="server" />
        <input type="hidden" id="hdnDir" runat="server" />
        <div id="divDocExlorer" runat="server">
            <span id="divUpFolder" runat="server"><a href="javascript:cmdUpFolder();">Up</a></span><span id="divUpFolderSpacer" runat="server"> | </span>
            <span id="divNewFolder" runat="server"><a href="javascript:cmdNewFolder();">New folder</a></span><span id="divNewFolderSpacer" runat="server"> | </span>
            <span id="divUploadDoc" runat="server"><a href="javascript:cmdUploadDoc();">Upload</a></span><span id="divUploadDocSpacer" runat="server"> | </span>
            <asp:TextBox ID="txtKeywords" runat="server" Visible="false" />
            Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
            (<asp:Label ID="lblNumRecords" runat="server" /> items)
            <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="cmdPage(-1);" />
            <select id="lstPageNum" runat="server" onchange="post();"></select>
            <input type="button" id="btnNext" runat="server" value="&gt;" onclick="cmdPage(1);" />
        </div>
        <asp:DataGrid ID="dgDocuments" runat="server" EnableViewState="false" AutoGenerateColumns="false" OnItemDataBound="CheckDocument" CssClass="grid" GridLines="None" CellPadding="2">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgDocument" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="Filename" />
                <asp:TemplateColumn><ItemTemplate><asp:Label ID="DateModified" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn />
                <asp:TemplateColumn><ItemTemplate><input type="button" id="btnAdd" runat="server" value="Add" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Literal ID="ltSysMsg" runat="server" />
        <iframe id="ifContext" style="display:none; position:absolute; width:120px; height:52px; border:1px solid #999; background:#fff;"></iframe>
    </form>
</body>
</html>
