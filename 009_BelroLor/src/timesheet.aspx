<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="timesheet.aspx.vb" Inherits="BelroLor.timesheet" %>
<%@ Register TagPrefix="bl" Namespace="BelroLor" Assembly="BelroLor" %>
<%-- The user's week timesheet (module 16; My Timesheet of the main frame's list): a row per record (and task) the
     user is assigned to (timesheet_assignment), the hours and minutes of each day in TimeBoxes, the row's and the
     day's totals; a row's save image posts hdnRecordID / hdnRecordTypeID / hdnTaskID, Previous / Next post hdnDir. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Timesheet</title>
    <script type="text/javascript">

        function cmdWeek(intDir) {
            document.form1.hdnDir.value = intDir;
            document.form1.submit();
        }

        function cmdGotoDate() {
            if (document.form1.txtGotoDate.value == "") {
                alert("Please enter a date.");
                return;
            }
            cmdWeek(0);
        }

        function CmdRecordClick(objRow) {
            var rows = objRow.parentNode.rows;
            for (var i = 0; i < rows.length; i++) rows[i].className = rows[i].className.replace(/ ?selected/, "");
            objRow.className += " selected";
        }

        function cmdGotoRecord(strRecordID, strRecordTypeID) {
            var aryPages = { "1": "manage_call_rich.aspx?callid=", "4": "manage_problem_rich.aspx?problemid=", "8": "manage_changerequest_rich.aspx?changerequestid=" };
            window.open((aryPages[strRecordTypeID] || aryPages["1"]) + strRecordID, "record" + strRecordID);
        }

        // The row's notes, kept in its hidden field until the row is saved.
        function cmdOpenNotes(objImg, strNotesID) {
            var objNotes = document.getElementById(strNotesID);
            var strNotes = prompt("Notes", objNotes.value);
            if (strNotes != null) objNotes.value = strNotes;
        }

        // No audit time service is in this installation: the boxes are left as typed.
        function CmdGetAuditTime(strHoursID, strMinutesID, intRecordID, intTaskID, intRecordTypeID, strDate) {
            alert("The audit time of " + strDate + " is not available.");
        }

        // A double click adds an hour (intMode 1) or a quarter of an hour (2) to the day's boxes.
        function CmdClickIncrement(intMode, strHoursID, strMinutesID, intDay) {
            var h = document.getElementById(strHoursID), m = document.getElementById(strMinutesID);
            if (h.disabled) return;
            var intMinutes = (parseInt(h.value, 10) || 0) * 60 + (parseInt(m.value, 10) || 0) + (intMode == 1 ? 60 : 15);
            if (intMinutes >= 24 * 60) return;
            h.value = ("0" + Math.floor(intMinutes / 60)).slice(-2);
            m.value = ("0" + (intMinutes % 60)).slice(-2);
        }

        function CmdSave(intRecordID, intRecordTypeID, intTaskID) {
            var f = document.form1;
            f.hdnRecordID.value = intRecordID;
            f.hdnRecordTypeID.value = intRecordTypeID;
            f.hdnTaskID.value = intTaskID;
            f.submit();
        }

    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnDir" runat="server" value="0" />
        <input type="hidden" id="hdnCDate" runat="server" />
        <input type="hidden" id="hdnRecordID" runat="server" value="0" />
        <input type="hidden" id="hdnRecordTypeID" runat="server" value="0" />
        <input type="hidden" id="hdnTaskID" runat="server" value="0" />
        <div class="panel">
            <p class="headingText">Timesheet - week of <asp:Label ID="lblDate" runat="server" /></p>
            <p>
                <input type="button" id="btnPrev" runat="server" value="&lt; Previous" onclick="cmdWeek(-1);" />
                <input type="button" id="btnNext" runat="server" value="Next &gt;" onclick="cmdWeek(1);" />
                <input type="text" id="txtGotoDate" runat="server" size="12" />
                <input type="button" value="..." title="Select date" onclick="window.open('versafctcalendar.aspx?dfield=txtGotoDate&dmode=1', 'versafctcalendar', 'width=260,height=300');" />
                <input type="button" id="btnGotoDate" runat="server" value="Go" onclick="cmdGotoDate();" />
            </p>
            <asp:GridView ID="gvTimesheet" runat="server" AutoGenerateColumns="false" ShowFooter="true" CssClass="table" GridLines="None">
                <Columns>
                    <asp:TemplateField>
                        <ItemTemplate>
                            <input type="hidden" id="hdnRecID" runat="server" />
                            <input type="hidden" id="hdnRecTypeID" runat="server" />
                            <input type="hidden" id="hdnSubRecID" runat="server" />
                            <asp:Image ID="imgGotoRecord" runat="server" style="cursor:pointer" />
                        </ItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="#">
                        <ItemTemplate><asp:Label ID="lblRecordID" runat="server" /></ItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Subject">
                        <ItemTemplate><asp:Label ID="lblRecordTitle" runat="server" /></ItemTemplate>
                    </asp:TemplateField>
                    <asp:BoundField DataField="TaskName" HeaderText="Task" />
                    <asp:TemplateField>
                        <ItemTemplate><input type="hidden" id="hdnNotes" runat="server" /><asp:Image ID="imgNotes" runat="server" style="cursor:pointer" /></ItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Mon">
                        <ItemTemplate><bl:TimeBoxes ID="vTime1" runat="server" /><asp:Image ID="imgTime1" runat="server" ImageUrl="images/clock.png" style="cursor:pointer" /></ItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Tue">
                        <ItemTemplate><bl:TimeBoxes ID="vTime2" runat="server" /><asp:Image ID="imgTime2" runat="server" ImageUrl="images/clock.png" style="cursor:pointer" /></ItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Wed">
                        <ItemTemplate><bl:TimeBoxes ID="vTime3" runat="server" /><asp:Image ID="imgTime3" runat="server" ImageUrl="images/clock.png" style="cursor:pointer" /></ItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Thu">
                        <ItemTemplate><bl:TimeBoxes ID="vTime4" runat="server" /><asp:Image ID="imgTime4" runat="server" ImageUrl="images/clock.png" style="cursor:pointer" /></ItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Fri">
                        <ItemTemplate><bl:TimeBoxes ID="vTime5" runat="server" /><asp:Image ID="imgTime5" runat="server" ImageUrl="images/clock.png" style="cursor:pointer" /></ItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Sat">
                        <ItemTemplate><bl:TimeBoxes ID="vTime6" runat="server" /><asp:Image ID="imgTime6" runat="server" ImageUrl="images/clock.png" style="cursor:pointer" /></ItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Sun">
                        <ItemTemplate><bl:TimeBoxes ID="vTime7" runat="server" /><asp:Image ID="imgTime7" runat="server" ImageUrl="images/clock.png" style="cursor:pointer" /></ItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Total">
                        <ItemTemplate><asp:Label ID="lblRowTotal" runat="server" /> <asp:Image ID="imgSave" runat="server" ImageUrl="images/time.png" AlternateText="Save" ToolTip="Save" style="cursor:pointer" /></ItemTemplate>
                    </asp:TemplateField>
                </Columns>
            </asp:GridView>
            <asp:Label ID="lblSysMsg" runat="server" CssClass="errortext" />
        </div>
    </form>
</body>
</html>
