<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="imagelisting.aspx.vb" Inherits="BelroLor.ImageListing" EnableEventValidation="false" %>
<%-- The image library of the rich-text editor (?vmode=1 also lists unpublished images): the folders and images of
     one level of tbl_Images (hdnLevelID; hdnTypeID 1/2/3 keeps only JPEG/GIF/PNG). A click selects (hdnImageID),
     a double-click on a folder opens it (the way back in hdnPrevList/hdnLinkList, hdnDir -1 goes up), the Delete
     key on a selected entry posts hdnDelete=1. No code blocks here: the code behind adds a script to the page. --%>
<!DOCTYPE html>
<html lang="en">
<head id="Head1" runat="server">
    <title>Images</title>
    <script type="text/javascript">
        var gSelected = null;
        function cmdSelectedImage(cell, intTypeID, intImageID, strName) {
            if (gSelected) gSelected.style.backgroundColor = "";
            gSelected = cell;
            cell.style.backgroundColor = "#CCE8FF";
            cell.tabIndex = 0;
            cell.focus();
            document.Form1.hdnImageID.value = intImageID;
            if (intTypeID == 1 && parent != window && parent.cmdImageSelected) parent.cmdImageSelected(intImageID, strName);
        }
        function CmdChangeFolder(intLevelID, intLinkedID, strTitle) {
            var f = document.Form1;
            f.hdnPrevList.value += "," + document.getElementById("FolderName").innerHTML;
            f.hdnLinkList.value += "," + f.hdnLevelID.value;
            f.hdnLevelID.value = intLevelID;
            f.hdnLinkedID.value = intLinkedID;
            f.submit();
            if (parent != window && parent.document.getElementById("FolderName")) parent.document.getElementById("FolderName").innerHTML = strTitle;
        }
        function CmdFolderUp() {
            var f = document.Form1;
            if (f.hdnPrevList.value == "") return;
            f.hdnDir.value = "-1";
            f.submit();
        }
        function CmdDelete(intImageID, intTypeID, strTitle) {
            var e = window.event;
            if (e && e.keyCode != 46) return;
            if (!confirm("Delete " + (intTypeID == 1 ? "the image " : "the folder ") + strTitle + "?")) return;
            var f = document.Form1;
            f.hdnImageID.value = intImageID;
            f.hdnDelete.value = "1";
            f.submit();
        }
        function CmdType(intTypeID) { document.Form1.hdnTypeID.value = intTypeID; document.Form1.submit(); }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnCategoryID" runat="server" />
        <input type="hidden" id="hdnTypeID" runat="server" />
        <input type="hidden" id="hdnMode" runat="server" />
        <input type="hidden" id="hdnDelete" runat="server" />
        <input type="hidden" id="hdnImageID" runat="server" />
        <input type="hidden" id="hdnLinkedID" runat="server" />
        <input type="hidden" id="hdnLevelID" runat="server" />
        <input type="hidden" id="hdnPrevName" runat="server" />
        <input type="hidden" id="hdnDir" runat="server" />
        <input type="hidden" id="hdnPrevList" runat="server" />
        <input type="hidden" id="hdnLinkList" runat="server" />
        <input type="hidden" id="hdnLinkID" runat="server" />
        <p><a href="javascript:CmdFolderUp();">Up</a> <span id="FolderName"></span>
            | <a href="javascript:CmdType(0);">All</a> <a href="javascript:CmdType(1);">JPEG</a> <a href="javascript:CmdType(2);">GIF</a> <a href="javascript:CmdType(3);">PNG</a></p>
        <asp:PlaceHolder ID="plhTable" runat="server" />
    </form>
</body>
</html>
