<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="survey_responses.aspx.vb" Inherits="BelroLor.survey_responses" %>
<%-- A survey's responses (?formid), a page at a time (sp_VSCT_Get_FormResponses_By_Page); opened from manage-survey.aspx. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Survey Responses</title>
    <script type="text/javascript">
        var objRow = null;
        function CmdRecordClick(o) { if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff"; }
        function cmdPage(intDir) { document.Form1.hdnDir.value = intDir; document.Form1.submit(); }
        // The answered survey is shown by the survey site (VersaSurveyURL), not part of this site.
        function cmdViewForm(strResponseID, strInstanceID) { }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <input type="hidden" id="hdnFormID" runat="server" />
        <input type="hidden" id="hdnMaxPages" runat="server" />
        <input type="hidden" id="hdnDir" runat="server" value="0" />
        <input type="hidden" id="hdnSortBy" runat="server" />
        <table><tr><td>Page <asp:Label ID="lblPageNum" runat="server" /> of <asp:Label ID="lblNumPages" runat="server" /> (<asp:Label ID="lblNumRecords" runat="server" /> responses)
            <input type="button" id="btnPrev" runat="server" class="btn" value="&lt;" onclick="cmdPage(-1);" />
            <input type="text" id="txtPageNum" runat="server" size="3" value="1" />
            <input type="button" id="btnNext" runat="server" class="btn" value="&gt;" onclick="cmdPage(1);" /></td></tr></table>
        <asp:DataGrid ID="dgFormResponses" runat="server" AutoGenerateColumns="false" CssClass="table" OnItemDataBound="Bound_FormResponses">
            <Columns>
                <asp:BoundColumn DataField="ResponseID" HeaderText="Response" />
                <asp:TemplateColumn HeaderText="Entered"><ItemTemplate><asp:Label ID="lblDateEntered" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Last Updated"><ItemTemplate><asp:Label ID="lblLastUpdated" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Label ID="lblSysMsg" runat="server" Text="No responses yet." />
    </form>
</body>
</html>
