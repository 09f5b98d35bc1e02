<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="viewArchivedCall.aspx.vb" Inherits="BelroLor.viewArchivedCall" ValidateRequest="false" %>
<%@ Register TagPrefix="uc" TagName="ArchivedCallBilling" Src="callbilling.ascx" %>
<%-- An archived call (?callid=N), read from its archive volume (tbl_Calls.ArchiveID, tbl_ArchiveVolumes): its
     details, requesters, attachments (getarchivedattachment.aspx), the history entries of the kinds ticked (Show
     posts the form again; files shown in their text through getarchivedstream.aspx) and its billing. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title><asp:Literal ID="LiteralTitle" runat="server" /></title>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="txtCallID" runat="server" />
        <asp:Image ID="imgCorporateLogo1" runat="server" AlternateText="" />
        <div class="toolbar">
            <asp:CheckBox ID="cboxComments" runat="server" Text="Comments" />
            <asp:CheckBox ID="cboxConfComments" runat="server" Text="Confidential comments" />
            <asp:CheckBox ID="cboxCorresepondence" runat="server" Text="Correspondence" />
            <asp:CheckBox ID="cboxTelMeetings" runat="server" Text="Telephone calls and meetings" />
            <input type="button" id="btnSubmit" runat="server" value="Show" onclick="document.Form1.submit();" />
            <input type="button" value="Print" onclick="window.print();" />
        </div>
        <h3><asp:Label ID="lblCustLabel1" runat="server" /> <%# oCallDetails.CallID %>: <%# Server.HtmlEncode(oCallDetails.Problem & "") %></h3>
        <table class="form">
            <tr><td><asp:Label ID="lblCustLabel2" runat="server" /></td><td><%# oCallDetails.CallID %></td><td>Status</td><td><%# Server.HtmlEncode(oCallDetails.CallStatus & "") %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel4" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.CallType & "") %></td><td>Received by</td><td><%# Server.HtmlEncode(oCallDetails.ReceivedBy & "") %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel8" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.QueueName & "") %></td><td><asp:Label ID="lblCustLabel9" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.SkillGroupName & "") %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel10" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.UserFullName & "") %></td><td>Logged by</td><td><%# Server.HtmlEncode(oCallDetails.HDUserFullName & "") %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel11" runat="server" /></td><td><%# oCallDetails.PriorityID %></td><td>Logged</td><td><%# oCallDetails.DateEntered %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel12" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.Key1Text & "") %></td><td>Due</td><td><%# oCallDetails.DueDate %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel13" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.Key2Text & "") %></td><td>Closed</td><td><%# oCallDetails.Closed %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel14" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.Key3Text & "") %></td><td><asp:Label ID="lblCustLabel6" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.SolutionType & "") %></td></tr>
        </table>
        <h4>Requesters</h4>
        <table class="form">
            <tr><td>Company</td><td><%# Server.HtmlEncode(oCallDetails.CompanyName & "") %></td><td>Company</td><td><%# Server.HtmlEncode(oCallDetails.ReqCompanyName & "") %></td></tr>
            <tr><td>First name</td><td><%# Server.HtmlEncode(oCallDetails.FirstName & "") %></td><td>First name</td><td><%# Server.HtmlEncode(oCallDetails.ReqFirstName & "") %></td></tr>
            <tr><td>Last name</td><td><%# Server.HtmlEncode(oCallDetails.LastName & "") %></td><td>Last name</td><td><%# Server.HtmlEncode(oCallDetails.ReqLastName & "") %></td></tr>
            <tr><td>E-mail</td><td><%# Server.HtmlEncode(oCallDetails.Email & "") %></td><td>E-mail</td><td><%# Server.HtmlEncode(oCallDetails.ReqEmail & "") %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel15" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.Division & "") %></td><td><asp:Label ID="lblCustLabel20" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.ReqDivision & "") %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel16" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.Department & "") %></td><td><asp:Label ID="lblCustLabel21" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.ReqDepartment & "") %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel17" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.Location & "") %></td><td><asp:Label ID="lblCustLabel22" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.ReqLocation & "") %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel18" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.Computer & "") %></td><td><asp:Label ID="lblCustLabel23" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.ReqComputer & "") %></td></tr>
            <tr><td><asp:Label ID="lblCustLabel19" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.Username & "") %></td><td><asp:Label ID="lblCustLabel24" runat="server" /></td><td><%# Server.HtmlEncode(oCallDetails.ReqUsername & "") %></td></tr>
        </table>
        <h4><asp:Label ID="lblCustLabel3" runat="server" /></h4><div><%# Server.HtmlEncode(oCallDetails.Problem & "") %></div>
        <h4><asp:Label ID="lblCustLabel5" runat="server" /></h4><div class="readingtext"><%# oCallDetails.Description %></div>
        <h4><asp:Label ID="lblCustLabel7" runat="server" /></h4><div class="readingtext"><%# oCallDetails.Solution %></div>
        <h4>Attachments</h4><asp:Literal ID="ltCallAttachments" runat="server" />
        <table id="tblTable1" runat="server" class="table"><tr><td><h4>Comments</h4><asp:Label ID="lblLabel1" runat="server" /></td></tr></table>
        <table id="tblTable3" runat="server" class="table"><tr><td><h4>Confidential comments</h4><asp:Label ID="lblLabel3" runat="server" /></td></tr></table>
        <table id="tblTable2" runat="server" class="table"><tr><td><h4>Correspondence</h4><asp:Label ID="lblLabel2" runat="server" /></td></tr></table>
        <table id="tblTable4" runat="server" class="table"><tr><td><h4>Telephone calls</h4><asp:Label ID="lblLabel4" runat="server" /></td></tr></table>
        <table id="tblTable5" runat="server" class="table"><tr><td><h4>Meetings</h4><asp:Label ID="lblLabel5" runat="server" /></td></tr></table>
        <h4>Billing</h4>
        <uc:ArchivedCallBilling ID="vBillingModule" runat="server" />
    </form>
</body>
</html>
