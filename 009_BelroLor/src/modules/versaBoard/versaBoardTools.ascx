<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="../../versaBoardTools.ascx.vb" Inherits="BelroLor.versaBoardTools" %>
<%-- The board's tool bar: previous / next page, pause the page rotation (when not designing) and, for an
     administrator, the designer's switch and, while designing, add and remove page. --%>
<div id="versaBoardTools" runat="server" class="versaBoardTools">
    <input type="button" class="btn" value="&lt;" title="Previous page" onclick="versaBoard.GotoPage(-1);" />
    <input type="button" class="btn" value="&gt;" title="Next page" onclick="versaBoard.GotoPage(1);" />
    <div id="versaBoardToolPause" runat="server" style="display: inline">
        <input type="button" class="btn" id="btnPause" value="Pause" title="Pause the page rotation" onclick="versaBoard.Pause(this);" />
    </div>
    <div id="versaBoardAdminTools" runat="server" style="display: inline"></div>
</div>
