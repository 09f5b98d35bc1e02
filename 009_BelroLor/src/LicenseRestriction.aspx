<%@ Page Language="vb" AutoEventWireup="false" %>

<script runat="server">
    ' Where a page's module licence check sends the user: names the module (moduleid) the licence does not hold.
    Function ModuleName() As String
        Dim intModuleID As Integer
        Integer.TryParse(Request.QueryString("moduleid"), intModuleID)
        Select Case intModuleID
            Case 2 : Return "Routing"
            Case 3 : Return "Scheduling"
            Case 4 : Return "Forms"
            Case 5 : Return "Assets"
            Case 6 : Return "Tasks"
            Case 8 : Return "Knowledge Base"
            Case 9 : Return "Form Builder"
            Case 10 : Return "VERSAtrak"
            Case 11 : Return "VERSAsheet"
            Case 12 : Return "Problems"
            Case 13 : Return "Change Requests"
            Case 16 : Return "Timesheets"
            Case 17 : Return "VERSAchat"
            Case 18 : Return "Task Workflow"
            Case Else : Return "Module " & intModuleID.ToString
        End Select
    End Function
</script>

<!DOCTYPE html>
<html lang="en">
<head>
    <!-- #INCLUDE FILE="includes/inc_htmlhead_ng.aspx" -->
    <title>belroLor - Licence Restriction</title>
</head>
<body>
    <div class="panel">
        <p class="headingText">Licence Restriction</p>
        <p class="errortext">The <%= Server.HtmlEncode(ModuleName()) %> module is not included in this licence.</p>
        <p class="systemtext">Ask the system administrator to enter a licence key that includes it.</p>
    </div>
</body>
</html>
