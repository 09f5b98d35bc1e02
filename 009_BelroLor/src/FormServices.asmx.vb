' Provides three SOAP web methods for maintaining form questions against the database whose
' connection string is GlobalSettings.FCTDSN. AddQuestionToForm and ChangeQuestionOrder each run a
' stored procedure and turn the reported row count into a Boolean success flag. GetQuestionDetails
' reads one question row and returns it as an XML document. Every call builds its own SqlDatabase
' and command, so no connection or command outlives a request. The only fields shared between
' methods are the settings object and strSQL, which GetQuestionDetails overwrites on each call
' before using it.
Imports System.Web.Services
Imports AlreRen.belroLor.Library

<System.Web.Services.WebService(Namespace:="http://tempuri.org/IxvadorFCT/FormServices")> _
Public Class FormServices
    Inherits System.Web.Services.WebService

    Private oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Only GetQuestionDetails sets and reads this, and it reassigns it on every call before
    ''' running the query.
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
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' The designer container is released only when disposing is True; the base class is disposed
    ''' in both cases.
    ''' </summary>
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

    ''' <summary>
    ''' Each argument is passed unchanged as a stored procedure parameter of the same name, so the
    ''' order and names here must match sp_AddQuestion_ToForm.
    ''' </summary>
    <WebMethod()> _
    Public Function AddQuestionToForm(ByVal FormID As Integer, ByVal QuestionID As Integer, ByVal Question As String, ByVal ResponseTypeID As Integer, ByVal DateOnly As Boolean, ByVal MinValue As Double, ByVal MaxValue As Double, ByVal DecimalPlaces As Integer, ByVal ShowAsPercent As Boolean, ByVal CurrencyFormat As Integer, ByVal Choices As String, ByVal ChoiceFormat As String, ByVal AdditionalField As Boolean, ByVal ResponseStyle As String, ByVal RequiredResponse As Boolean, ByVal ErrorMessage As String, ByVal AllowHTML As Boolean, _
                            ByVal MaxCharacters As Integer, ByVal DefaultValue As String, ByVal CreatedBy As Integer, ByVal UpdatedBy As Integer) As Boolean

        Dim bolReturnValue As Boolean = False
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(oGlobalSettings.FCTDSN)
        Dim cmd As System.Data.Common.DbCommand = db.GetStoredProcCommand("sp_AddQuestion_ToForm")

        db.AddInParameter(cmd, "FormID", SqlDbType.Int, FormID)
        db.AddInParameter(cmd, "QuestionID", SqlDbType.Int, QuestionID)
        db.AddInParameter(cmd, "Question", SqlDbType.NVarChar, Question)
        db.AddInParameter(cmd, "ResponseTypeID", SqlDbType.Int, ResponseTypeID)
        db.AddInParameter(cmd, "DateOnly", SqlDbType.Bit, DateOnly)
        ' MinValue and MaxValue arrive as Double but are sent as Decimal parameters, so the
        ' procedure's declared precision and scale decide how a value such as 2.345 is stored.
        db.AddInParameter(cmd, "MinValue", SqlDbType.Decimal, MinValue)
        db.AddInParameter(cmd, "MaxValue", SqlDbType.Decimal, MaxValue)
        db.AddInParameter(cmd, "DecimalPlaces", SqlDbType.Int, DecimalPlaces)
        db.AddInParameter(cmd, "ShowAsPercent", SqlDbType.Bit, ShowAsPercent)
        db.AddInParameter(cmd, "CurrencyFormat", SqlDbType.Int, CurrencyFormat)
        db.AddInParameter(cmd, "Choices", SqlDbType.NVarChar, Choices)
        db.AddInParameter(cmd, "ChoiceFormat", SqlDbType.NVarChar, ChoiceFormat)
        db.AddInParameter(cmd, "AdditionalField", SqlDbType.Bit, AdditionalField)
        db.AddInParameter(cmd, "ResponseStyle", SqlDbType.NVarChar, ResponseStyle)
        db.AddInParameter(cmd, "RequiredResponse", SqlDbType.Bit, RequiredResponse)
        db.AddInParameter(cmd, "ErrorMessage", SqlDbType.NVarChar, ErrorMessage)
        db.AddInParameter(cmd, "AllowHTML", SqlDbType.Bit, AllowHTML)
        db.AddInParameter(cmd, "MaxCharacters", SqlDbType.Int, MaxCharacters)
        db.AddInParameter(cmd, "DefaultValue", SqlDbType.NVarChar, DefaultValue)
        db.AddInParameter(cmd, "CreatedBy", SqlDbType.Int, CreatedBy)
        db.AddInParameter(cmd, "UpdatedBy", SqlDbType.Int, UpdatedBy)

        ' ExecuteNonQuery returns the affected row count, so success needs at least one reported
        ' row; a count of 0, or the -1 SQL Server reports when row counts are suppressed, both
        ' give False.
        Dim intReturnCode As Integer = db.ExecuteNonQuery(cmd)
        cmd.Dispose()
        cmd = Nothing

        If intReturnCode > 0 Then
            bolReturnValue = True
        End If

        Return bolReturnValue
    End Function

    ''' <summary>
    ''' The whole new sequence travels as one NVarChar string under the parameter name NewOrder, and
    ''' sp_ChangeQuestionOrder interprets its format.
    ''' </summary>
    <WebMethod()> _
    Public Function ChangeQuestionOrder(ByVal FormID As Integer, ByVal SeqOrder As String) As Boolean

        Dim bolReturnValue As Boolean = False
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(oGlobalSettings.FCTDSN)
        Dim cmd As System.Data.Common.DbCommand = db.GetStoredProcCommand("sp_ChangeQuestionOrder")

        db.AddInParameter(cmd, "FormID", SqlDbType.Int, FormID)
        db.AddInParameter(cmd, "NewOrder", SqlDbType.NVarChar, SeqOrder)

        Dim intReturnCode As Integer = db.ExecuteNonQuery(cmd)
        cmd.Dispose()
        cmd = Nothing

        If intReturnCode > 0 Then
            bolReturnValue = True
        End If

        Return bolReturnValue
    End Function

    ''' <summary>
    ''' The DataSet's XML becomes the result, so a question that matches no row still loads as a
    ''' document with an empty root element.
    ''' </summary>
    <WebMethod()> _
    Public Function GetQuestionDetails(ByVal FormID As Integer, ByVal QuestionID As Integer) As System.Xml.XmlDocument

        Dim xmlResult As New System.Xml.XmlDocument
        Dim db As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(oGlobalSettings.FCTDSN)
        ' This empty DataSet is replaced by the one ExecuteDataSet returns.
        Dim ds As New DataSet

        ' Both IDs are Integers, so FormID 5 and QuestionID 12 produce "... WHERE FormID = 5 AND
        ' QuestionID = 12".
        strSQL = "SELECT * From tbl_VFCTQuestions WHERE FormID = " & FormID & " AND QuestionID = " & QuestionID
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)
        xmlResult.LoadXml(ds.GetXml)

        ds.Dispose()
        ds = Nothing

        Return xmlResult
    End Function


End Class
