' Web methods that look up rows in tbl_VCRMFunction whose FunctionDate falls today or later, by
' name prefix, exact name or ID, and return the DataSet XML or a NotFound placeholder. Each method
' takes the current time as a string, passes it through DateFormatTools after setting Region from
' GlobalSettings, and embeds the result in the SQL text as a quoted literal, while the search
' value is sent as a parameter. DateDiff(d, FunctionDate, today) <= 0 keeps a function dated
' tomorrow (-1) or today (0) and drops one dated yesterday (1).
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
Public Class function_service
    Inherits System.Web.Services.WebService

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
    ''' Region feeds DateFormatTools so the embedded date literal is formatted for the configured
    ''' region; both values are read once per instance.
    ''' </summary>
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Private intRegion As Integer = oGlobalSettings.Region
    Private intSearchSize As Integer = oGlobalSettings.SearchPageSize
    Private strConnect As String = oGlobalSettings.CRMDSN
    Private strSQL As String

    <WebMethod(EnableSession:=True)> _
   Public Function GetFunctionByName(ByVal FunctionName As String) As XmlDocument

        Dim oDoc As New XmlDocument
        Dim strBuild As String = "<NewDataSet><NotFound /></NewDataSet>"
        ' Assigning Date.Now to a String uses the current culture's date format, which
        ' CorrectFormat then rewrites.
        Dim dtNow As String = Date.Now
        Dim oDF As New DateFormatTools(strConnect)
        oDF.Region = intRegion

        ' Prefix match: "Gala" finds "Gala Dinner"; an empty name matches every current function.
        strSQL = "Select FunctionID, VenueID, FunctionName From tbl_VCRMFunction " & _
            " WHERE DateDiff(d, FunctionDate, '" & oDF.CorrectFormat(dtNow, True) & "') <= 0 " & _
             " AND FunctionName LIKE @FunctionName + '%'"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(dbCommand, "FunctionName", SqlDbType.NVarChar, FunctionName)

        Dim ds As DataSet = db.ExecuteDataSet(dbCommand)

        If ds.Tables(0).Rows.Count > 0 Then
            strBuild = ds.GetXml
        End If

        oDoc.LoadXml(strBuild)
        Return oDoc


    End Function

    ''' <summary>
    ''' Same date filter as GetFunctionByName, but requires an exact name match.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function GetExactFunctionByName(ByVal FunctionName As String) As XmlDocument

        Dim oDoc As New XmlDocument
        Dim strBuild As String = "<NewDataSet><NotFound /></NewDataSet>"
        Dim dtNow As String = Date.Now
        Dim oDF As New DateFormatTools(strConnect)
        oDF.Region = intRegion

        strSQL = "Select FunctionID, VenueID, FunctionName From tbl_VCRMFunction " &
            " WHERE DateDiff(d, FunctionDate, '" & oDF.CorrectFormat(dtNow, True) & "') <= 0 " &
             " AND FunctionName = @FunctionName"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(dbCommand, "FunctionName", SqlDbType.NVarChar, FunctionName)

        Dim ds As DataSet = db.ExecuteDataSet(dbCommand)

        If ds.Tables(0).Rows.Count > 0 Then
            strBuild = ds.GetXml
        End If

        oDoc.LoadXml(strBuild)
        Return oDoc


    End Function


    ''' <summary>
    ''' The ID is sent as NVarChar, and a function dated in the past is reported as NotFound even
    ''' when the ID exists.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
   Public Function GetFunctionNameByID(ByVal FunctionID As String) As XmlDocument

        Dim oDoc As New XmlDocument
        Dim strBuild As String = "<NewDataSet><NotFound /></NewDataSet>"
        Dim dtNow As String = Date.Now
        Dim oDF As New DateFormatTools(strConnect)
        oDF.Region = intRegion

        strSQL = "Select FunctionID, VenueID, FunctionName From tbl_VCRMFunction " &
            " WHERE DateDiff(d, FunctionDate, '" & oDF.CorrectFormat(dtNow, True) & "') <= 0 " &
             " AND FunctionID = @FunctionID"

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(dbCommand, "FunctionID", SqlDbType.NVarChar, FunctionID)

        Dim ds As DataSet = db.ExecuteDataSet(dbCommand)

        If ds.Tables(0).Rows.Count > 0 Then
            strBuild = ds.GetXml
        End If

        oDoc.LoadXml(strBuild)
        Return oDoc


    End Function

End Class
