<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="hotnews_category.aspx.vb" Inherits="BelroLor.hotnews_category" %>
<%-- Hot-news categories (administrators): the list, and the chosen (?catid) or a new one with the addresses its news
     is tweeted / posted to. Every post back saves the form. --%>
<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Hot News Categories</title>

    <script type="text/javascript">

        var gRow = null;

        function CmdRecordClick(objRow) {
            if (gRow) gRow.style.backgroundColor = "";
            gRow = objRow;
            objRow.style.backgroundColor = "#cce8ff";
        }

        function CmdRowSelected(intCategoryID) {
            location.href = "hotnews_category.aspx?catid=" + intCategoryID;
        }

        function cmdNew() {
            location.href = "hotnews_category.aspx";
        }

        function cmdSave() {
            var f = document.form1;
            if (f.txtTitle.value.replace(/\s/g, "") == "") {
                alert("Please enter a title.");
                return;
            }
            f.hdnSave.value = "1";
            f.submit();
        }

        function cmdTab(intTab) {
            document.getElementById("divTwitter").style.display = (intTab == 2) ? "" : "none";
            document.getElementById("divFacebook").style.display = (intTab == 3) ? "" : "none";
        }

    </script>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="hdnMode" runat="server" value="0" />
        <input type="hidden" id="hdnCategoryID" runat="server" value="" />
        <input type="hidden" id="hdnSave" runat="server" value="0" />
        <input type="hidden" id="hdnBrowse" runat="server" value="0" />
        <input type="hidden" id="hdnSortBy" runat="server" value="0" />
        <input type="hidden" id="hdnMaxPages" runat="server" value="0" />
        <input type="hidden" id="hdnDir" runat="server" value="0" />
        <div class="panel">
            <p class="headingText">Hot News Category</p>
            <label>ID</label> <input type="text" id="txtCategoryID" runat="server" readonly="readonly" value="Auto" />
            <label for="txtTitle">Title</label>
            <input type="text" id="txtTitle" runat="server" class="form-control" />
            <label for="txtDescription">Description</label>
            <textarea id="txtDescription" runat="server" rows="3" cols="60"></textarea>
            <table>
                <tr>
                    <td id="tab2" runat="server"><a href="javascript:cmdTab(2);">Twitter</a></td>
                    <td id="tab3" runat="server"><a href="javascript:cmdTab(3);">Facebook</a></td>
                </tr>
            </table>
            <div id="divTwitter">
                From <input type="text" id="txtTwitterFrom" runat="server" />
                To <input type="text" id="txtTwitterTo" runat="server" />
                Cc <input type="text" id="txtTwitterCc" runat="server" />
                Bcc <input type="text" id="txtTwitterBcc" runat="server" />
                <select id="lstTwitterSubject" runat="server"></select>
                <select id="lstTwitterBody" runat="server"></select>
            </div>
            <div id="divFacebook" style="display:none">
                From <input type="text" id="txtFacebookFrom" runat="server" />
                To <input type="text" id="txtFacebookTo" runat="server" />
                Cc <input type="text" id="txtFacebookCc" runat="server" />
                Bcc <input type="text" id="txtFacebookBcc" runat="server" />
                <select id="lstFacebookSubject" runat="server"></select>
                <select id="lstFacebookBody" runat="server"></select>
            </div>
            <input type="button" value="Save" onclick="cmdSave();" />
            <input type="button" value="New" onclick="cmdNew();" />
            <p class="errortext"><asp:Label ID="lblSysMsg" runat="server" /></p>
            <p><asp:Label ID="lblNumRecords" runat="server" /> categories</p>
            <asp:GridView ID="gvCategoryList" runat="server" AutoGenerateColumns="False" CssClass="grid" Width="100%">
                <Columns>
                    <asp:BoundField DataField="CategoryTitle" HeaderText="Category" />
                    <asp:BoundField DataField="HasTweet" HeaderText="Twitter" />
                    <asp:BoundField DataField="HasFacebook" HeaderText="Facebook" />
                </Columns>
            </asp:GridView>
        </div>
    </form>
</body>
</html>
