<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="kbview.aspx.vb" Inherits="VersaKB.kbview" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title></title>
    <link rel="stylesheet" type="text/css" href="kb.css" />
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <p class="kbSmall"><a href="search.aspx">Search</a></p>
        <h1><%# Server.HtmlEncode(oKnowledgeBase.ArticleTitle) %></h1>
        <p class="kbSmall">Article <%# Server.HtmlEncode(oKnowledgeBase.ArticleNum) %> |
            <%# Server.HtmlEncode(oKnowledgeBase.Category) %> | <%# Server.HtmlEncode(oKnowledgeBase.Queue) %> |
            Created <%# oKnowledgeBase.DateCreated %> | Last reviewed <%# oKnowledgeBase.DateLastReviewed %></p>
        <div class="kbSection">
            <div class="kbHeading">Applies to</div>
            <ul><asp:Literal ID="ltAppliesTo" runat="server" /></ul>
        </div>
        <div id="divSection1" runat="server" class="kbSection">
            <div class="kbHeading"><%# oKnowledgeBase.Heading1 %></div>
            <div><%# oKnowledgeBase.Section1 %></div>
        </div>
        <div id="divSection2" runat="server" class="kbSection">
            <div class="kbHeading"><%# oKnowledgeBase.Heading2 %></div>
            <div><%# oKnowledgeBase.Section2 %></div>
        </div>
        <div id="divSection3" runat="server" class="kbSection">
            <div class="kbHeading"><%# oKnowledgeBase.Heading3 %></div>
            <div><%# oKnowledgeBase.Section3 %></div>
        </div>
        <div id="divSection4" runat="server" class="kbSection">
            <div class="kbHeading"><%# oKnowledgeBase.Heading4 %></div>
            <div><%# oKnowledgeBase.Section4 %></div>
        </div>
        <div id="divSection5" runat="server" class="kbSection">
            <div class="kbHeading"><%# oKnowledgeBase.Heading5 %></div>
            <div><%# oKnowledgeBase.Section5 %></div>
        </div>
        <div id="divSection6" runat="server" class="kbSection">
            <div class="kbHeading"><%# oKnowledgeBase.Heading6 %></div>
            <div><%# oKnowledgeBase.Section6 %></div>
        </div>
        <div id="divSection7" runat="server" class="kbSection">
            <div class="kbHeading"><%# oKnowledgeBase.Heading7 %></div>
            <div><%# oKnowledgeBase.Section7 %></div>
        </div>
        <div id="divAdditionalResources" runat="server" class="kbSection">
            <div class="kbHeading">Related articles</div>
            <asp:DataGrid ID="dgAdditionalResources" runat="server" AutoGenerateColumns="false" ShowHeader="false" GridLines="None">
                <Columns>
                    <asp:TemplateColumn>
                        <ItemTemplate>
                            <a href='kbview.aspx?kbaid=<%# Eval("RecordID") %>'><%# Server.HtmlEncode(Eval("ArticleTitle").ToString()) %></a>
                        </ItemTemplate>
                    </asp:TemplateColumn>
                </Columns>
            </asp:DataGrid>
        </div>
        <div id="divAttachments" runat="server" class="kbSection">
            <div class="kbHeading">Attachments</div>
            <asp:DataGrid ID="dgAttachments" runat="server" AutoGenerateColumns="false" ShowHeader="false" GridLines="None" OnItemDataBound="CheckAttachment">
                <Columns>
                    <asp:TemplateColumn>
                        <ItemTemplate>
                            <img id="imgAttach" runat="server" alt="" />
                            <a href='kb_getattachment.aspx?articleid=<%# Eval("ArticleID") %>&amp;seqnum=<%# Eval("SeqNum") %>&amp;siteid=<%# Eval("SiteID") %>'><%# Server.HtmlEncode(Eval("FileName").ToString()) %></a>
                            <span class="kbSmall">(<%# Eval("FileSize") %> bytes)</span>
                        </ItemTemplate>
                    </asp:TemplateColumn>
                </Columns>
            </asp:DataGrid>
        </div>
        <div id="divVote" runat="server" class="kbSection">
            <div class="kbHeading">Did this article help you?</div>
            <input type="radio" id="rbRadio1" name="rbVote" value="1" runat="server" /><label for="rbRadio1">Yes</label>
            <input type="radio" id="rbRadio2" name="rbVote" value="2" runat="server" /><label for="rbRadio2">No</label>
            <input type="radio" id="rbRadio3" name="rbVote" value="3" runat="server" /><label for="rbRadio3">Does not apply</label>
            <input type="hidden" id="kbaid" runat="server" />
            <input type="submit" id="btnVote" value="Send" />
        </div>
        <div id="divVoteComplete" runat="server" class="kbSection" visible="false">
            Thank you for your feedback.
        </div>
        <p class="kbSmall">Provided by <a href='mailto:<%# ProvidedByEmail %>'><%# ProvidedBy %></a> |
            Powered by <a href='<%# PoweredByURL %>'><%# PoweredBy %></a></p>
    </form>
</body>
</html>
