<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="../../versaBoardSettings.ascx.vb" Inherits="BelroLor.versaBoardSettings" %>
<%-- The designer's settings panels: a board's name, state and queues (versaBoard.BoardEditMode, saved through
     api/Report/SaveVersaBoardDetails) and a report tile's size, dates, chart and display options
     (versaBoard.EditMode, saved through api/Report/UpdateVersaBoard). --%>
<div id="divBoardSettings" class="versaBoardSettings" style="display: none">
    <p class="headingText">versaBoard</p>
    <table class="form">
        <tr><td>Name</td><td><input type="text" id="txtBoardName" size="30" maxlength="255" /></td></tr>
        <tr><td>Active</td><td><input type="checkbox" id="cboxBoardActive" /></td></tr>
        <tr><td>Public</td><td><input type="checkbox" id="cboxBoardPublic" /></td></tr>
        <tr><td>Queues</td><td><div id="divBoardQueues"></div></td></tr>
    </table>
    <input type="button" class="btn btn-primary" value="Save" onclick="versaBoard.SaveBoard();" />
    <input type="button" class="btn" value="Cancel" onclick="versaBoard.CloseSettings();" />
</div>
<div id="divReportSettings" class="versaBoardSettings" style="display: none">
    <p class="headingText">Report</p>
    <table class="form">
        <tr><td>Width</td><td><input type="text" id="txtChartWidth" size="6" /></td><td>Height</td><td><input type="text" id="txtChartHeight" size="6" /></td></tr>
        <tr><td>From</td><td><input type="text" id="txtStartDate" size="14" /></td><td>To</td><td><input type="text" id="txtEndDate" size="14" /></td></tr>
        <tr><td>Chart</td><td><select id="lstChartType"><option value="">From the report</option><option value="report">Report's chart</option><option value="none">None</option></select></td>
            <td>Border</td><td><select id="lstBorderStyle"><option value="">Default</option><option value="versaBoardReportBorder-None">None</option><option value="versaBoardReportBorder-Shadow">Shadow</option></select></td></tr>
        <tr><td>Table</td><td><select id="lstShowTable"><option value="none">None</option><option value="below">Below</option><option value="above">Above</option></select></td>
            <td>3D</td><td><input type="checkbox" id="cboxEnable3D" /></td></tr>
        <tr><td>Heading</td><td><input type="checkbox" id="cboxShowHeading" /></td><td>Description</td><td><input type="checkbox" id="cboxShowDescription" /></td></tr>
        <tr><td>Title</td><td><input type="checkbox" id="cboxShowTitle" /></td><td>Header / footer</td><td><input type="checkbox" id="cboxShowHeader" /> <input type="checkbox" id="cboxShowFooter" /></td></tr>
        <tr><td>Parameters</td><td colspan="3"><input type="text" id="txtParameters" size="40" /></td></tr>
    </table>
    <input type="button" class="btn btn-primary" value="Save" onclick="versaBoard.SaveReport();" />
    <input type="button" class="btn" value="Cancel" onclick="versaBoard.CloseSettings();" />
</div>
