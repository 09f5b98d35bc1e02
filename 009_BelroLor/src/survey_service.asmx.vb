' Exposes SOAP web methods over the survey database: adding a question to a form, reordering a
' form's questions, returning one question row as XML, and building a report definition. The
' report builder reads a form's questions in sequence order. It turns each question into one or
' more SQL select expressions against the response table, plus a matching column list, then wraps
' both in an XML document. Every method opens its own SqlDatabase from the connection string
' captured when the instance is built, so no call order is needed between them.
Imports System.ComponentModel
Imports System.Web.Services
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Xml

<WebService(Namespace:="http://tempuri.org/IxvadorFCT/FormServices")> _
Public Class survey_service
    Inherits System.Web.Services.WebService
    Dim oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Field initializers run in declaration order, so this reads the DSN from the settings object
    ''' created just above; placed before that field it would read from Nothing.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.IxvadorSurveyDSN
    ''' <summary>
    ''' Shared scratch text for the two ad hoc queries; each method assigns it before use, so
    ''' nothing carries over from one call to the next.
    ''' </summary>
    Dim strSQL As String

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
    End Sub

    'GENERAL SETUP SECTION
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub


#End Region

    'FORM QUESTION SERVICES
    <WebMethod()> _
    Public Function AddQuestionToForm(ByVal FormID As Integer, ByVal QuestionID As Integer, ByVal Question As String, ByVal ResponseTypeID As Integer, ByVal DateOnly As Boolean, ByVal MinValue As Double, ByVal MaxValue As Double, ByVal DecimalPlaces As Integer, ByVal ShowAsPercent As Boolean, ByVal CurrencyFormat As Integer, ByVal Choices As String, ByVal ChoiceFormat As String, ByVal AdditionalField As Boolean, ByVal AdditionalFieldMessage As String, ByVal HorizontalDisplay As Boolean, ByVal ResponseStyle As String, ByVal RequiredResponse As Boolean, ByVal ErrorMessage As String, ByVal AllowHTML As Boolean, ByVal MaxCharacters As Integer, ByVal DefaultValue As String, ByVal CreatedBy As Integer, ByVal UpdatedBy As Integer) As Boolean
        Dim blnReturn As Boolean = False
        Dim intReturn As Integer
        Dim sqlDB As New SqlDatabase(strConnect)
        Dim dbCMD As DbCommand = sqlDB.GetStoredProcCommand("sp_VSCT_AddQuestion_ToForm")

        ' Parameter names carry no @ prefix. Values go in as typed parameters, so text such as
        ' Question or Choices reaches the procedure as data and not as SQL text. HorizontalDisplay
        ' is added last, which is harmless because stored procedure parameters bind by name.
        sqlDB.AddInParameter(dbCMD, "FormID", SqlDbType.Int, FormID)
        sqlDB.AddInParameter(dbCMD, "QuestionID", SqlDbType.Int, QuestionID)
        sqlDB.AddInParameter(dbCMD, "Question", SqlDbType.NVarChar, Question)
        sqlDB.AddInParameter(dbCMD, "ResponseTypeID", SqlDbType.Int, ResponseTypeID)
        sqlDB.AddInParameter(dbCMD, "DateOnly", SqlDbType.Bit, DateOnly)
        sqlDB.AddInParameter(dbCMD, "MinValue", SqlDbType.Float, MinValue)
        sqlDB.AddInParameter(dbCMD, "MaxValue", SqlDbType.Float, MaxValue)
        sqlDB.AddInParameter(dbCMD, "DecimalPlaces", SqlDbType.Float, DecimalPlaces)
        sqlDB.AddInParameter(dbCMD, "ShowAsPercent", SqlDbType.Bit, ShowAsPercent)
        sqlDB.AddInParameter(dbCMD, "CurrencyFormat", SqlDbType.Int, CurrencyFormat)
        sqlDB.AddInParameter(dbCMD, "Choices", SqlDbType.NVarChar, Choices)
        sqlDB.AddInParameter(dbCMD, "ChoiceFormat", SqlDbType.NVarChar, ChoiceFormat)
        sqlDB.AddInParameter(dbCMD, "AdditionalField", SqlDbType.Bit, AdditionalField)
        sqlDB.AddInParameter(dbCMD, "AdditionalFieldMessage", SqlDbType.NVarChar, AdditionalFieldMessage)
        sqlDB.AddInParameter(dbCMD, "ResponseStyle", SqlDbType.NVarChar, ResponseStyle)
        sqlDB.AddInParameter(dbCMD, "RequiredResponse", SqlDbType.Bit, RequiredResponse)
        sqlDB.AddInParameter(dbCMD, "ErrorMessage", SqlDbType.NVarChar, ErrorMessage)
        sqlDB.AddInParameter(dbCMD, "AllowHTML", SqlDbType.Bit, AllowHTML)
        sqlDB.AddInParameter(dbCMD, "MaxCharacters", SqlDbType.Int, MaxCharacters)
        sqlDB.AddInParameter(dbCMD, "DefaultValue", SqlDbType.NVarChar, DefaultValue)
        sqlDB.AddInParameter(dbCMD, "CreatedBy", SqlDbType.Int, CreatedBy)
        sqlDB.AddInParameter(dbCMD, "UpdatedBy", SqlDbType.Int, UpdatedBy)
        sqlDB.AddInParameter(dbCMD, "HorizontalDisplay", SqlDbType.Bit, HorizontalDisplay)

        intReturn = sqlDB.ExecuteNonQuery(dbCMD)
        ' True only when the procedure reports at least one affected row; zero, or the -1 that
        ' ADO.NET returns when row counts are suppressed, yields False.
        If intReturn > 0 Then
            blnReturn = True
        End If
        Return blnReturn
    End Function

    <WebMethod()> _
    Public Function ChangeQuestionOrder(ByVal FormID As Integer, ByVal SeqOrder As String) As Boolean
        Dim blnReturn As Boolean = False
        Dim intReturn As Integer
        Dim sqlDB As New SqlDatabase(strConnect)
        Dim dbCMD As DbCommand = sqlDB.GetStoredProcCommand("sp_VSCT_ChangeQuestionOrder")
        sqlDB.AddInParameter(dbCMD, "FormID", SqlDbType.Int, FormID)
        ' The whole new ordering travels as one string; its format is whatever
        ' sp_VSCT_ChangeQuestionOrder parses, and nothing here checks it.
        sqlDB.AddInParameter(dbCMD, "NewOrder", SqlDbType.VarChar, SeqOrder)

        intReturn = sqlDB.ExecuteNonQuery(dbCMD)
        ' Same rule as AddQuestionToForm: success means at least one affected row was reported.
        If intReturn > 0 Then
            blnReturn = True
        End If
        Return blnReturn
    End Function

    <webMethod()> _
    Public Function GetQuestionDetails(ByVal FormID As Integer, ByVal QuestionID As Integer) As XmlDocument
        Dim xmlDoc As New XmlDocument
        Dim sqlDB As New SqlDatabase(strConnect)
        Dim dsData As DataSet
        ' FormID and QuestionID are Integers, so only their digits enter the text; for example,
        ' FormID 12 and QuestionID 3 give WHERE FormID = 12 AND QuestionID = 3.
        strSQL = "SELECT * From tbl_VSCTQuestions WHERE FormID = " & FormID & " AND QuestionID = " & QuestionID
        dsData = sqlDB.ExecuteDataSet(CommandType.Text, strSQL)

        ' GetXml serializes every table and row of the DataSet; with no matching question the text
        ' still parses, just without row elements.
        xmlDoc.LoadXml(dsData.GetXml)
        Return xmlDoc
    End Function

    <WebMethod()> _
    Public Function GenerateReport(ByVal FormID As Integer, ByVal FormName As String) As XmlDocument
        Dim xmlReport As New XmlDocument
        Dim oUtils As New utils1

        Dim strQuery As String = ""
        Dim strQuestion As String = ""
        Dim intQuestionID As Integer = 1
        Dim intResponseTypeID As Integer
        Dim strChoices() As String
        Dim strChoiceFormat As String = ""
        Dim intC As Integer
        Dim blnAdditionalField As Boolean = False

        Dim sqlDB As New SqlDatabase(strConnect)
        ' Type 1 questions are left out and the rest arrive in SeqOrder, which fixes the column
        ' order of both the generated query and the column list.
        strSQL = "Select * From tbl_VSCTQuestions Where FormID = " & FormID.ToString & " AND ResponseTypeID <> 1 Order By SeqOrder"
        Dim drData As SqlClient.SqlDataReader
        drData = sqlDB.ExecuteReader(CommandType.Text, strSQL)

        Dim strColumns As String = String.Empty
        Dim intColID As Integer = 0
        Try
            Do While drData.Read
                strQuestion = drData("Question")
                intQuestionID = drData("QuestionID")
                intResponseTypeID = drData("ResponseTypeID")
                ' intColID numbers the report columns from 1, one per question read, and the same
                ' number names the SQL aliases (Response3, CHECKBOX_3_1 and so on), tying each
                ' column element to its query output.
                intColID = intColID + 1
                ' Question text is reduced to plain text and then escaped, so characters like < or
                ' & cannot break the XML built below.
                strColumns = strColumns & "<column visible=""true"" id=""" & intColID.ToString & """>" & System.Security.SecurityElement.Escape(oUtils.HTMLToPlainText(strQuestion)) & "</column>"

                Select Case intResponseTypeID
                    Case Is = 4 'CHOICES
                        ' Choices may be separated by CRLF or by |; both become | before
                        ' splitting. Single quotes are doubled first because each choice is later
                        ' written inside a quoted SQL literal.
                        strChoices = Strings.Split(Replace(Replace(drData("Choices"), "'", "''"), vbCrLf, "|"), "|")
                        strChoiceFormat = drData("ChoiceFormat")
                        ' Set for every choice question so a NULL value does not inherit the
                        ' previous question's setting.
                        If Not IsDBNull(drData("AdditionalField")) Then
                            blnAdditionalField = drData("AdditionalField")
                        Else
                            blnAdditionalField = False
                        End If
                        ' Case-insensitive match; any other format is treated as a single answer
                        ' whose stored Response text is reported as is.
                        If String.Compare(strChoiceFormat, "CHECKBOX", True) = 0 Then
                            For intC = 0 To strChoices.Length - 1
                                ' Each checkbox choice yields two columns: the choice text as a
                                ' constant and a bit testing its flag in ResponseIndex, with
                                ' choice intC on bit 2^intC. Example: ResponseIndex 5 (binary 101)
                                ' marks choices 1 and 3 picked and choice 2 not.
                                strQuery = strQuery & vbCrLf & "'" & strChoices(intC) & "'  As [" & strChoiceFormat & "_" & intColID.ToString & "_" & CStr(intC + 1) & "], (SELECT CASE WHEN POWER(2," & intC & ") & ResponseIndex = 0 THEN CAST(0 As Bit) ELSE CAST(1 As Bit) END FROM tbl_VSCTResponses WHERE FormID = " & FormID & " AND ResponseID = A.ResponseID AND ResponseGUID = A.ResponseGUID AND QuestionID = " & intQuestionID & " And InstanceID = A.InstanceID) As [" & strChoiceFormat & "_Picked_" & intColID.ToString & "_" & CStr(intC + 1) & "], "
                            Next
                            If blnAdditionalField Then
                                ' The extra free-text option takes the next bit after the listed
                                ' choices: with 3 choices it is tested with POWER(2,3) = 8 and
                                ' named as choice 4.
                                strQuery = strQuery & vbCrLf & "'Others'  As [" & strChoiceFormat & "_" & intColID.ToString & "_" & CStr(strChoices.Length + 1) & "], (SELECT CASE WHEN POWER(2," & strChoices.Length & ") & ResponseIndex = 0 THEN CAST(0 As Bit) ELSE CAST(1 As Bit) END FROM tbl_VSCTResponses WHERE FormID = " & FormID & " AND ResponseID = A.ResponseID AND ResponseGUID = A.ResponseGUID AND QuestionID = " & intQuestionID & " And InstanceID = A.InstanceID) As [" & strChoiceFormat & "_Picked_" & intColID.ToString & "_" & CStr(strChoices.Length + 1) & "], "
                            End If
                        Else 'RADIO BUTTON
                            ' Every subquery is correlated to the outer row A by ResponseID,
                            ' ResponseGUID and InstanceID, so each column holds that form
                            ' instance's answer to this one question.
                            strQuery = strQuery & vbCrLf & "(Select CAST(Response As Nvarchar(1000)) FROM tbl_VSCTResponses WHERE FormID = " & FormID & " AND ResponseID = A.ResponseID AND ResponseGUID = A.ResponseGUID AND QuestionID = " & intQuestionID & " And InstanceID = A.InstanceID) As [Response" & intColID.ToString & "], "
                        End If
                    Case Is = 5 'NUMERIC
                        ' Numeric answers pass through a 20-character string before the Decimal
                        ' cast; like the other casts, this runs only when the report query is
                        ' executed, not here.
                        strQuery = strQuery & vbCrLf & "(Select CAST(CAST(Response As Nvarchar(20)) As Decimal) From tbl_VSCTResponses WHERE FormID = " & FormID & " AND ResponseID = A.ResponseID AND ResponseGUID = A.ResponseGUID AND QuestionID = " & intQuestionID & " And InstanceID = A.InstanceID) As [Response" & intColID.ToString & "], "
                    Case Is = 6 'CURRENCY
                        strQuery = strQuery & vbCrLf & "(Select CAST(Response As Money) From tbl_VSCTResponses WHERE FormID = " & FormID & " AND ResponseID = A.ResponseID AND ResponseGUID = A.ResponseGUID AND QuestionID = " & intQuestionID & " And InstanceID = A.InstanceID) As [Response" & intColID.ToString & "], "
                    Case Is = 7 'DATE/TIME
                        strQuery = strQuery & vbCrLf & "(Select CAST(Response As DateTime) From tbl_VSCTResponses WHERE FormID = " & FormID & " AND ResponseID = A.ResponseID AND ResponseGUID = A.ResponseGUID AND QuestionID = " & intQuestionID & " And InstanceID = A.InstanceID) As [Response" & intColID.ToString & "], "
                    Case Is = 8 'CHECK BOX
                        strQuery = strQuery & vbCrLf & "(Select CAST(CAST(Response As varchar(1)) As Bit) From tbl_VSCTResponses WHERE FormID = " & FormID & " AND ResponseID = A.ResponseID AND ResponseGUID = A.ResponseGUID AND QuestionID = " & intQuestionID & " And InstanceID = A.InstanceID) As [Response" & intColID.ToString & "], "
                    Case Else 'ALL OTHER RESPONSE TYPES
                        strQuery = strQuery & vbCrLf & "(Select CAST(Response As Nvarchar(4000)) From tbl_VSCTResponses WHERE FormID = " & FormID & " AND ResponseID = A.ResponseID AND ResponseGUID = A.ResponseGUID AND QuestionID = " & intQuestionID & " And InstanceID = A.InstanceID) As [Response" & intColID.ToString & "], "
                End Select
            Loop
        Finally
            ' Closing in Finally releases the reader even if a cast in the loop throws.
            drData.Close()
            drData = Nothing
        End Try


        Dim strQueryResult As String
        strQueryResult = String.Empty

        ' Empty only when the form has no questions other than type 1.
        If strQuery <> "" Then
            ' Every fragment ends in a comma and a space, so cutting two characters drops the
            ' final separator and leaves the select list ending in ].
            strQuery = Left(strQuery, Len(strQuery) - 2)
            ' Rows of A that share ResponseID, ResponseGUID and InstanceID produce identical
            ' output, so DISTINCT keeps one row per form instance. [STARTDATE1] and [ENDDATE1]
            ' stay as literal placeholders for the report consumer, and the times stretch the
            ' range over the whole end day.
            strQuery = "Select DISTINCT " & strQuery & ", DateEntered, LastUpdated FROM tbl_VSCTResponses A" _
            & vbCrLf & "INNER JOIN tbl_VSCTFormStatus ON tbl_VSCTFormStatus.ResponseID = A.ResponseID AND tbl_VSCTFormStatus.ResponseGUID = A.ResponseGUID AND tbl_VSCTFormStatus.InstanceID = A.InstanceID  WHERE A.FormID = " & FormID.ToString _
            & vbCrLf & " AND LastUpdated BETWEEN '[STARTDATE1] 00:00:00' AND '[ENDDATE1] 23:59:59' ORDER BY LastUpdated DESC" _
            & vbCrLf
            ' The two date columns follow the question columns: with four question columns they
            ' get ids 5 and 6.
            strColumns = strColumns & "<column visible=""true"" id=""" & (intColID + 1).ToString & """>Date Entered</column>"
            strColumns = strColumns & "<column visible=""true"" id=""" & (intColID + 2).ToString & """>Last Updated</column>"

            ' The query sits in CDATA so its quotes and brackets need no escaping, while the title
            ' is escaped like the column names.
            strQueryResult = "<SurveyReport>" _
            & "<ReportData>" _
            & "<Reporting>" _
            & "<ReportTitle>ixvadorSurvey Reporting</ReportTitle>" _
            & "<Report>" _
            & "<Title>" & System.Security.SecurityElement.Escape(FormName) & "</Title>" _
            & "<Query><![CDATA[" & strQuery & "]]></Query>" _
            & "<Columns>" & strColumns & "</Columns>" _
            & "</Report>" _
            & "</Reporting>" _
            & "</ReportData>" _
            & "</SurveyReport>"
        Else
            ' Callers get a bare NoReport element instead of a report with an empty query.
            strQueryResult = "<NoReport />"
        End If
        ' LoadXml parses the assembled text.
        xmlReport.LoadXml(strQueryResult)
        Return xmlReport
    End Function

End Class
