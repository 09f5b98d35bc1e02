<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CorrespondenceTemplateList.aspx.vb" Inherits="BelroLor.CorrespondenceTemplateList" %>

<!DOCTYPE html>
<html lang="en">
<head runat="server">
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>Correspondence templates</title>
    <script type="text/javascript">
        // Correspondence templates by first letter (?alpha=1..26, 27 all); a click picks one, "Edit" opens it in
        // ManageCorrespondence, "Delete" reloads with ?del=1&templateid=.
        var objRow = null, intTemplateID = 0;
        function cmdSelect(o, intID, strName) { if (objRow) objRow.style.backgroundColor = ""; objRow = o; o.style.backgroundColor = "#ddeeff"; intTemplateID = intID; }
        function cmdNew() { window.open("ManageCorrespondence.aspx?TemplateID=-99", "_blank", "width=800,height=700"); }
        function cmdEdit() { if (intTemplateID) window.open("ManageCorrespondence.aspx?TemplateID=" + intTemplateID, "_blank", "width=800,height=700"); }
        function cmdDelete() { if (intTemplateID && confirm("Delete this template?")) location.href = "CorrespondenceTemplateList.aspx?del=1&templateid=" + intTemplateID + "&alpha=27"; }
        function cmdAlpha(n) { location.href = "CorrespondenceTemplateList.aspx?alpha=" + n; }
    </script>
</head>
<body>
    <form id="Form1" runat="server">
        <p>
            <input type="button" value="New" onclick="cmdNew();" />
            <input type="button" value="Edit" onclick="cmdEdit();" />
            <input type="button" value="Delete" onclick="cmdDelete();" />
            <script type="text/javascript">
                for (var i = 1; i <= 26; i++) document.write('<a href="javascript:cmdAlpha(' + i + ')">' + String.fromCharCode(64 + i) + '</a> ');
            </script>
            <a href="javascript:cmdAlpha(27)">All</a>
        </p>
        <asp:DataGrid ID="dgTemplates" runat="server" AutoGenerateColumns="false" GridLines="None" OnItemDataBound="CheckTemplate">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><img id="imgAtt" runat="server" src="images/attach.gif" alt="Attachments" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="TemplateName" HeaderText="Template" />
                <asp:TemplateColumn HeaderText="Last updated"><ItemTemplate><asp:Label ID="lastdate" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
