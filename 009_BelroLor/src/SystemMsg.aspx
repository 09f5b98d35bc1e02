<%@ Page Language="vb" AutoEventWireup="true" %>
<%-- Where a record page sends a user it refuses: ?msgmode=1/41/81 the call/problem/change request is locked by
     someone else, 2/42/82 it does not exist, 3/43/83 it cannot be updated (archived, no right to manage it, or
     locked), 100 its archived copy was not found; with the record's number (callid, problemid, changerequestid). --%>
<script runat="server">
    Function Message() As String
        Dim strID As String = Request.QueryString("callid") & Request.QueryString("problemid") & Request.QueryString("changerequestid")
        If Not IsNumeric(strID) Then strID = ""
        Select Case Request.QueryString("msgmode")
            Case "1", "41", "81" : Return "Record " & strID & " is locked by another user."
            Case "2", "42", "82" : Return "Record " & strID & " does not exist."
            Case "3", "43", "83" : Return "Record " & strID & " cannot be updated: it is archived, locked, or you may not manage it."
            Case "100" : Return "The archived copy of record " & strID & " was not found."
            Case Else : Return "The request cannot be completed."
        End Select
    End Function
</script>
<!DOCTYPE html>
<html lang="en">
<head>
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>System message</title>
</head>
<body>
    <div class="panel"><p id="pMessage"><%= Server.HtmlEncode(Message()) %></p>
        <p><a href="javascript:window.close();">Close</a></p></div>
</body>
</html>
