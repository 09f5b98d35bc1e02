<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="MainVenues.aspx.vb" Inherits="BelroLor.MainVenues" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Venues</title>
    <script type="text/javascript">
        // Venue maintenance around VenueList: add/edit open CRM_ManageVenue; delete posts hdnDelete 1 (mark the
        // picked venue to be deleted) or -1 (take the mark off again).
        var blnMarked = false;
        function CmdSelectVenue(strVenueID, blnToBeDeleted) {
            document.Form1.hdnVenueID.value = strVenueID;
            blnMarked = blnToBeDeleted;
            document.Form1.btnDelete.value = blnToBeDeleted ? "Undelete" : "Delete";
        }
        function CmdAdd() { window.open("CRM_ManageVenue.aspx", "_blank", "width=800,height=600"); }
        function CmdEdit() {
            var f = document.Form1;
            if (f.hdnVenueID.value == "") { alert("Please select a venue."); return; }
            window.open("CRM_ManageVenue.aspx?VenueID=" + f.hdnVenueID.value, "_blank", "width=800,height=600");
        }
        function CmdDelete() {
            var f = document.Form1;
            if (f.hdnVenueID.value == "") { alert("Please select a venue."); return; }
            f.hdnDelete.value = blnMarked ? "-1" : "1";
            f.submit();
        }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnVenueID" runat="server" />
        <input type="hidden" id="hdnDelete" runat="server" />
        <p>
            <input type="button" id="btnAdd" runat="server" value="Add" onclick="CmdAdd();" />
            <input type="button" id="btnEdit" runat="server" value="Edit" onclick="CmdEdit();" />
            <input type="button" id="btnDelete" runat="server" value="Delete" onclick="CmdDelete();" />
            <input type="button" id="btnRefresh" runat="server" value="Refresh" onclick="location.href = 'MainVenues.aspx';" />
            <input type="button" id="btnClose" runat="server" value="Close" onclick="window.close();" />
        </p>
        <iframe src="VenueList.aspx" width="100%" height="400"></iframe>
    </form>
</body>
</html>
