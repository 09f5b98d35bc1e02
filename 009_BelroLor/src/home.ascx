<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="home.ascx.vb" Inherits="BelroLor.home" %>
<%@ Register TagPrefix="uc" TagName="buttontile" Src="buttontile.ascx" %>
<%-- The lite home page (mainlite8.aspx?pagemode=1): today's date and tiles, each opening the user's calls of a
     status (mainlite8.aspx?pagemode=2&callstatusid=S) with the count of them, or a new call. --%>
<h3><asp:Label ID="lblToday" runat="server" /></h3>
<div class="tiles">
    <uc:buttontile ID="TileButton1" runat="server" ButtonText="New call" ButtonSize="large" ButtonColour="#2d89ef" TextColour="#fff" TextPosition="4" ButtonClick="window.location='manage_call_lite.aspx';" />
    <uc:buttontile ID="TileButton2" runat="server" ButtonText="My current calls" ButtonColour="#00a300" TextColour="#fff" TextPosition="4" CounterQuery="MYCURRENTCALLS" ButtonClick="window.location='mainlite8.aspx?pagemode=2&callstatusid=-1';" />
    <uc:buttontile ID="TileButton3" runat="server" ButtonText="New" ButtonColour="#1e7145" TextColour="#fff" TextPosition="4" CounterQuery="MYNEWCALLS" ButtonClick="window.location='mainlite8.aspx?pagemode=2&callstatusid=1';" />
    <uc:buttontile ID="TileButton4" runat="server" ButtonText="Due today" ButtonColour="#ffc40d" TextPosition="4" CounterQuery="MYDUETODAYCALLS" ButtonClick="window.location='mainlite8.aspx?pagemode=2&callstatusid=-1';" />
    <uc:buttontile ID="TileButton5" runat="server" ButtonText="Overdue" ButtonColour="#ee1111" TextColour="#fff" TextPosition="4" CounterQuery="MYOVERDUECALLS" ButtonClick="window.location='mainlite8.aspx?pagemode=2&callstatusid=-1';" />
    <uc:buttontile ID="TileButton6" runat="server" ButtonText="Pending" ButtonColour="#9f00a7" TextColour="#fff" TextPosition="4" CounterQuery="MYPENDINGCALLS" ButtonClick="window.location='mainlite8.aspx?pagemode=2&callstatusid=4';" />
    <uc:buttontile ID="TileButton7" runat="server" ButtonText="Stalled" ButtonColour="#603cba" TextColour="#fff" TextPosition="4" CounterQuery="MYSTALLEDCALLS" ButtonClick="window.location='mainlite8.aspx?pagemode=2&callstatusid=-1';" />
    <uc:buttontile ID="TileButton8" runat="server" ButtonText="E-mail updates" ButtonColour="#00aba9" TextColour="#fff" TextPosition="4" CounterQuery="MYEMAILUPDATES" ButtonClick="window.location='mainlite8.aspx?pagemode=2&callstatusid=-1';" />
    <uc:buttontile ID="TileButton9" runat="server" ButtonText="All my calls" ButtonSize="small" ButtonColour="#2b5797" TextColour="#fff" TextPosition="1" ButtonClick="window.location='mainlite8.aspx?pagemode=2';" />
    <uc:buttontile ID="TileButton10" runat="server" ButtonText="Sign out" ButtonSize="small" ButtonColour="#7e3878" TextColour="#fff" TextPosition="1" ButtonClick="cmdSystemLogout('logout.aspx');" />
    <uc:buttontile ID="TileButton11" runat="server" Visible="false" />
    <uc:buttontile ID="TileButton12" runat="server" Visible="false" />
    <uc:buttontile ID="TileButton13" runat="server" Visible="false" />
    <uc:buttontile ID="TileButton14" runat="server" Visible="false" />
    <uc:buttontile ID="TileButton15" runat="server" Visible="false" />
    <uc:buttontile ID="TileButton16" runat="server" Visible="false" />
    <uc:buttontile ID="TileButton17" runat="server" Visible="false" />
    <uc:buttontile ID="TileButton18" runat="server" Visible="false" />
</div>
