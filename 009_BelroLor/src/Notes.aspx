<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Notes.aspx.vb" Inherits="BelroLor.Notes" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Notes</title>
    <script type="text/javascript">
        // The notes of an organisation or contact: paging (hdnDir -1/+1, lstPageNum), sort (hdnSortBy,
        // negative descending), delete (hdnDeleteNoteID); a double click opens ManageNote.
        var objRow = null;
        function CmdPage(intDir) { document.Form1.hdnDir.value = intDir; document.Form1.submit(); }
        function CmdSort(intSortBy) { document.Form1.hdnSortBy.value = intSortBy; document.Form1.submit(); }
        function CmdRecordClick(o) { if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff"; }
        function CmdNewNote() { CmdEditNote(""); }
        function CmdEditNote(strNoteID) {
            var f = document.Form1;
            window.open("ManageNote.aspx?ParentTypeID=" + f.hdnParentTypeID.value + "&ParentID=" + f.hdnParentID.value +
                (strNoteID != "" ? "&NoteID=" + strNoteID : ""), "_blank", "width=700,height=500");
        }
        function CmdDeleteNote(strNoteID, strSubject) {
            if (!confirm("Delete the note '" + strSubject + "'?")) return;
            document.Form1.hdnDeleteNoteID.value = strNoteID;
            document.Form1.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnSortBy" runat="server" />
        <input type="hidden" id="hdnMaxPages" runat="server" value="1" />
        <input type="hidden" id="hdnDir" runat="server" value="0" />
        <input type="hidden" id="hdnParentID" runat="server" />
        <input type="hidden" id="hdnParentTypeID" runat="server" />
        <input type="hidden" id="hdnDeleteNoteID" runat="server" />
        <table id="Table1" runat="server"><tr><td><input type="button" value="New note" onclick="CmdNewNote();" /></td></tr></table>
        <table id="tblPager" runat="server"><tr><td>
            <input type="button" id="btnPrev" runat="server" value="&lt;" onclick="CmdPage(-1);" />
            Page <select id="lstPageNum" runat="server" onchange="CmdPage(0);"></select>
            <input type="button" id="btnNext" runat="server" value="&gt;" onclick="CmdPage(1);" />
            <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" />
            (<asp:Label ID="lblNumRecords" runat="server" /> notes)
        </td></tr></table>
        <asp:GridView ID="gvNotes" runat="server" AutoGenerateColumns="false" GridLines="None">
            <Columns>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblSubject" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblDateEntered" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Label ID="lblLastUpdated" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Image ID="imgTrash" runat="server" ImageUrl="images/trash.png" AlternateText="Delete" /></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
        <asp:Label ID="lblSysMsg" runat="server" />
    </form>
</body>
</html>
