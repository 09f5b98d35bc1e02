Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' Fills the tags of the queues' mail templates (subjects, open/close/escalation messages) with the values of a
''' call, problem, change request or task, and puts footers and prefixes into HTML mail bodies.
''' Tags (any case): the record's number ([CALLID], [PROBLEMID], [CHANGEREQUESTID], [TASKID]), [SUBJECT],
''' [DESCRIPTION], [SOLUTION], [STATUS], [QUEUENAME], [USERFULLNAME] (assigned user), [PRIORITY], [DUEDATE],
''' [DATELOGGED], the primary requestor ([PRCOMPANY], [PRJOBTITLE], [PRFIRSTNAME], [PRLASTNAME], [PRPHONE],
''' [PRDIVISION], [PRDEPARTMENT], [PRLOCATION], [PRCOMPUTER], [PRUSERNAME], [PREMAIL]) and the system labels
''' ([SYSLABEL1] ...). Dates are written in the Region's format. With blnHTML the values are HTML-encoded.
''' </summary>
Public Class MailUtil

    Private _strConnectionString As String = ""
    Private _objCall As CallDetails
    Private _objProblem As ProblemDetails
    Private _objChangeRequest As ChangeRequestDetails

    ' Tags of the primary requestor and the other fields the call, problem and change request share
    Private Shared ReadOnly _strCommonTags(,) As String = { _
        {"[DESCRIPTION]", "Description"}, {"[QUEUENAME]", "QueueName"}, {"[USERFULLNAME]", "UserFullName"}, _
        {"[PRIORITY]", "PriorityID"}, {"[DUEDATE]", "DueDate"}, {"[DATELOGGED]", "DateEntered"}, _
        {"[PRCOMPANY]", "CompanyName"}, {"[PRJOBTITLE]", "JobTitle"}, {"[PRFIRSTNAME]", "FirstName"}, _
        {"[PRLASTNAME]", "LastName"}, {"[PRPHONE]", "Phone"}, {"[PRDIVISION]", "Division"}, _
        {"[PRDEPARTMENT]", "Department"}, {"[PRLOCATION]", "Location"}, {"[PRCOMPUTER]", "Computer"}, _
        {"[PRUSERNAME]", "Username"}, {"[PREMAIL]", "Email"}}

    Public WriteOnly Property ConnectionString() As String
        Set(ByVal value As String)
            _strConnectionString = value
        End Set
    End Property

#Region "Records"

    ''' <summary>Loads the call whose tags ParseMailText fills; False when there is no such call.</summary>
    Public Function GetCallDetails(ByVal intCallID As Integer) As Boolean
        _objCall = New CallDetails
        _objCall.ConnectionString = _strConnectionString
        _objCall.CallID = intCallID
        Return _objCall.GetCallDetails()
    End Function

    Public Function GetProblemDetails(ByVal intProblemID As Integer) As Boolean
        _objProblem = New ProblemDetails
        _objProblem.ConnectionString = _strConnectionString
        _objProblem.ProblemID = intProblemID
        Return _objProblem.GetProblemDetails()
    End Function

    Public Function GetChangeRequestDetails(ByVal intChangeRequestID As Integer) As Boolean
        _objChangeRequest = New ChangeRequestDetails
        _objChangeRequest.ConnectionString = _strConnectionString
        _objChangeRequest.ChangeRequestID = intChangeRequestID
        Return _objChangeRequest.GetChangeRequestDetails()
    End Function

#End Region

#Region "Tags"

    ''' <summary>The tags of the call loaded by GetCallDetails (text unchanged when none is loaded).</summary>
    Public Function ParseMailText(ByVal strText As String, ByVal intRegion As Integer, Optional ByVal blnHTML As Boolean = False) As String
        If _objCall Is Nothing Then Return strText
        strText = ReplaceTag(strText, "[CALLID]", _objCall.CallID, intRegion, blnHTML)
        strText = ReplaceTag(strText, "[SUBJECT]", _objCall.Problem, intRegion, blnHTML)
        strText = ReplaceTag(strText, "[SOLUTION]", _objCall.Solution, intRegion, blnHTML)
        strText = ReplaceTag(strText, "[STATUS]", _objCall.CallStatus, intRegion, blnHTML)
        Return ReplaceCommonTags(strText, _objCall, intRegion, blnHTML)
    End Function

    ''' <summary>The tags of the problem loaded by GetProblemDetails.</summary>
    Public Function ParseProblemMailText(ByVal strText As String, ByVal intRegion As Integer, Optional ByVal blnHTML As Boolean = False) As String
        If _objProblem Is Nothing Then Return strText
        strText = ReplaceTag(strText, "[PROBLEMID]", _objProblem.ProblemID, intRegion, blnHTML)
        strText = ReplaceTag(strText, "[SUBJECT]", _objProblem.Problem, intRegion, blnHTML)
        strText = ReplaceTag(strText, "[SOLUTION]", _objProblem.Solution, intRegion, blnHTML)
        strText = ReplaceTag(strText, "[STATUS]", _objProblem.ProblemStatus, intRegion, blnHTML)
        Return ReplaceCommonTags(strText, _objProblem, intRegion, blnHTML)
    End Function

    ''' <summary>The tags of the change request loaded by GetChangeRequestDetails.</summary>
    Public Function ParseChangeRequestMailText(ByVal strText As String, ByVal intRegion As Integer, Optional ByVal blnHTML As Boolean = False) As String
        If _objChangeRequest Is Nothing Then Return strText
        strText = ReplaceTag(strText, "[CHANGEREQUESTID]", _objChangeRequest.ChangeRequestID, intRegion, blnHTML)
        strText = ReplaceTag(strText, "[SUBJECT]", _objChangeRequest.ChangeRequest, intRegion, blnHTML)
        strText = ReplaceTag(strText, "[STATUS]", _objChangeRequest.ChangeRequestStatus, intRegion, blnHTML)
        Return ReplaceCommonTags(strText, _objChangeRequest, intRegion, blnHTML)
    End Function

    ''' <summary>
    ''' The tags of a task (action): [TASKID], [DETAILS] (its notes), [STATUS], [DUEDATE], [DATELOGGED] and
    ''' [ESCALATIONLEVEL] (intEscalationLevel), then the system labels. The parent record's tags are filled by
    ''' ParseMailText after GetCallDetails(RecordID).
    ''' </summary>
    Public Function ParseActionMailText(ByVal objTaskDetails As TaskDetails, ByVal strText As String, ByVal intRegion As Integer, ByVal intEscalationLevel As Integer, Optional ByVal blnHTML As Boolean = False) As String
        If objTaskDetails Is Nothing Then Return strText
        strText = ReplaceTag(strText, "[TASKID]", objTaskDetails.TaskID, intRegion, blnHTML)
        strText = ReplaceTag(strText, "[DETAILS]", objTaskDetails.Notes, intRegion, blnHTML)
        strText = ReplaceTag(strText, "[STATUS]", objTaskDetails.ActionStatus, intRegion, blnHTML)
        strText = ReplaceTag(strText, "[DUEDATE]", objTaskDetails.DueDate, intRegion, blnHTML)
        strText = ReplaceTag(strText, "[DATELOGGED]", objTaskDetails.DateEntered, intRegion, blnHTML)
        strText = ReplaceTag(strText, "[ESCALATIONLEVEL]", intEscalationLevel, intRegion, blnHTML)
        Return ReplaceSysLabels(strText, blnHTML)
    End Function

    Private Function ReplaceCommonTags(ByVal strText As String, ByVal objRecord As Object, ByVal intRegion As Integer, ByVal blnHTML As Boolean) As String
        For i As Integer = 0 To _strCommonTags.GetUpperBound(0)
            If InStr(strText, _strCommonTags(i, 0), CompareMethod.Text) > 0 Then
                strText = ReplaceTag(strText, _strCommonTags(i, 0), CallByName(objRecord, _strCommonTags(i, 1), CallType.Get), intRegion, blnHTML)
            End If
        Next
        Return ReplaceSysLabels(strText, blnHTML)
    End Function

    Private Function ReplaceSysLabels(ByVal strText As String, ByVal blnHTML As Boolean) As String
        If InStr(strText, "[SYSLABEL", CompareMethod.Text) = 0 Then Return strText
        Dim oGlobalSettings As New GlobalSettings
        Return Regex.Replace(strText, "\[SYSLABEL(\d+)\]", Function(m As Match) Encoded(CStr(oGlobalSettings.SysLabels("SysLabel" & m.Groups(1).Value)), blnHTML), RegexOptions.IgnoreCase)
    End Function

    Private Shared Function ReplaceTag(ByVal strText As String, ByVal strTag As String, ByVal objValue As Object, ByVal intRegion As Integer, ByVal blnHTML As Boolean) As String
        If strText Is Nothing OrElse InStr(strText, strTag, CompareMethod.Text) = 0 Then Return strText
        Dim strValue As String
        If objValue Is Nothing OrElse IsDBNull(objValue) Then
            strValue = ""
        ElseIf TypeOf objValue Is Date Then
            strValue = RegionDate(CDate(objValue), intRegion)
        Else
            strValue = CStr(objValue)
        End If
        Return Replace(strText, strTag, Encoded(strValue, blnHTML), 1, -1, CompareMethod.Text)
    End Function

    Private Shared Function Encoded(ByVal strValue As String, ByVal blnHTML As Boolean) As String
        If strValue Is Nothing Then Return ""
        If Not blnHTML Then Return strValue
        Return Replace(HttpUtility.HtmlEncode(strValue), vbCrLf, "<br />")
    End Function

    ''' <summary>A date in the Region's format (as the pages show them); no date gives "".</summary>
    Private Shared Function RegionDate(ByVal datValue As Date, ByVal intRegion As Integer) As String
        If datValue = Date.MinValue Then Return ""
        Select Case intRegion
            Case enumRegion.US
                Return datValue.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
            Case enumRegion.UK
                Return datValue.ToString("dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
            Case enumRegion.US_12
                Return datValue.ToString("MM/dd/yyyy h:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)
            Case Else
                Return datValue.ToString("dd/MM/yyyy h:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)
        End Select
    End Function

#End Region

#Region "Survey link and HTML bodies"

    ''' <summary>
    ''' Puts the survey link of record intRecordID where the text has the tag [SURVEY]: the survey URL with
    ''' qs = utils1.EncryptString("CALLID=n&amp;CHECKSUM=c"), c being utils1.CalcCheckSum("CALLID=n"), which is what
    ''' utils1.ValidateQSCheckSum accepts on the survey's side.
    ''' </summary>
    Public Function ApplySurveyCheckSum(ByVal strText As String, ByVal strSurveyURL As String, ByVal intRecordID As Integer) As String
        If strText Is Nothing OrElse InStr(strText, "[SURVEY]", CompareMethod.Text) = 0 Then Return strText
        Dim oUtils As New utils1
        Dim strQuery As String = "CALLID=" & intRecordID.ToString
        strQuery = strQuery & "&CHECKSUM=" & oUtils.CalcCheckSum(strQuery).ToString
        Dim strLink As String = If(strSurveyURL, "") & If(InStr(strSurveyURL, "?") > 0, "&", "?") & "qs=" & HttpUtility.UrlEncode(oUtils.EncryptString(strQuery))
        Return Replace(strText, "[SURVEY]", strLink, 1, -1, CompareMethod.Text)
    End Function

    ''' <summary>Adds strAppend at the end of an HTML body (before its closing body tag when it has one).</summary>
    Public Function AppendToHTML(ByVal strHTML As String, ByVal strAppend As String) As String
        If strHTML Is Nothing Then strHTML = ""
        Dim intAt As Integer = strHTML.LastIndexOf("</body>", StringComparison.OrdinalIgnoreCase)
        If intAt < 0 Then Return strHTML & strAppend
        Return strHTML.Insert(intAt, If(strAppend, ""))
    End Function

    ''' <summary>Puts strPrefix at the start of an HTML body (after its opening body tag when it has one).</summary>
    Public Function PrefixToHTML(ByVal strHTML As String, ByVal strPrefix As String) As String
        If strHTML Is Nothing Then strHTML = ""
        Dim objMatch As Match = Regex.Match(strHTML, "<body[^>]*>", RegexOptions.IgnoreCase)
        If Not objMatch.Success Then Return strPrefix & strHTML
        Return strHTML.Insert(objMatch.Index + objMatch.Length, If(strPrefix, ""))
    End Function

#End Region

End Class
