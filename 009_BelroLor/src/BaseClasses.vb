' Collects shared web helpers. SystemWebTools fills ListBox, DropDownList and HtmlSelect controls
' from a SQL query using its ConnectionString property, which must be set before any fill call; it
' can also add an ALL entry or write window-closing script. TableLogging appends a timestamped
' message to an Azure storage table and creates the table if it does not exist. colourpalette is a
' Web Forms page that reads an alert ID and a colour from the query string and data-binds the page
' with them on the first request.
Option Explicit On

Imports System
Imports System.Runtime.Serialization.Json
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Diagnostics
Imports System.Web.UI.HtmlControls
Imports VB = Microsoft.VisualBasic.Strings
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class SystemWebTools

    Private _strConnectionString As String

    Public Property ConnectionString() As String
        Get
            Return _strConnectionString
        End Get
        Set(value As String)
            _strConnectionString = value
        End Set
    End Property


    ''' <summary>
    ''' Runs strQuery as plain SQL text and binds the first result table. When blnSelectBelow is
    ''' set, a "{ Select Below }" entry with value 0 goes at index 0. A nonzero intListValue then
    ''' selects the item whose value matches; no match leaves the default selection. Returns True on
    ''' every path that completes, and database errors propagate to the caller.
    ''' </summary>
    Public Function Set_ListBox(ByVal oListControl As ListBox, ByVal strQuery As String, ByVal strValueField As String, ByVal strTextField As String, ByVal blnSelectBelow As Boolean, ByVal intListValue As Integer) As Boolean

        Dim intIndex As Integer = 0

        Dim oDB As New SqlDatabase(_strConnectionString)
        Dim ds As New DataSet
        ds = oDB.ExecuteDataSet(CommandType.Text, strQuery)

        With oListControl

            .DataSource = ds.Tables(0).DefaultView
            .DataValueField = strValueField
            .DataTextField = strTextField
            .DataBind()

            If blnSelectBelow Then
                .Items.Insert(0, New ListItem("{ Select Below }", "0"))
            End If

            ' Zero means no preselection, and it is also the value of the Select Below entry.
            If intListValue = 0 Then
            Else
                intIndex = .Items.IndexOf(oListControl.Items.FindByValue(intListValue.ToString))
                If intIndex <> -1 Then
                    .SelectedIndex = intIndex
                End If
            End If

        End With

        ds.Dispose()
        ds = Nothing

        Return True


    End Function

    ''' <summary>
    ''' Applies the same fill and selection rules as Set_ListBox to a DropDownList.
    ''' </summary>
    Public Function Set_DropDownListBox(ByVal oListControl As DropDownList, ByVal strQuery As String, ByVal strValueField As String, ByVal strTextField As String, ByVal blnSelectBelow As Boolean, ByVal intListValue As Integer) As Boolean

        Dim intIndex As Integer = 0

        Dim oDB As New SqlDatabase(_strConnectionString)
        Dim ds As New DataSet
        ds = oDB.ExecuteDataSet(CommandType.Text, strQuery)

        With oListControl

            .DataSource = ds.Tables(0).DefaultView
            .DataValueField = strValueField
            .DataTextField = strTextField
            .DataBind()

            If blnSelectBelow Then
                .Items.Insert(0, New ListItem("{ Select Below }", "0"))
            End If

            If intListValue = 0 Then
            Else
                intIndex = .Items.IndexOf(oListControl.Items.FindByValue(intListValue.ToString))
                If intIndex <> -1 Then
                    .SelectedIndex = intIndex
                End If
            End If

        End With

        ds.Dispose()
        ds = Nothing

        Return True


    End Function

    ''' <summary>
    ''' Applies the same fill and selection rules as Set_ListBox to an HtmlSelect, which
    ''' AddALLOption can then extend.
    ''' </summary>
    Public Function Set_HTMLListBox(ByVal oListControl As HtmlSelect, ByVal strQuery As String, ByVal strValueField As String, ByVal strTextField As String, ByVal blnSelectBelow As Boolean, ByVal intListValue As Integer) As Boolean

        Dim intIndex As Integer = 0

        Dim oDB As New SqlDatabase(_strConnectionString)
        Dim ds As New DataSet
        ds = oDB.ExecuteDataSet(CommandType.Text, strQuery)

        With oListControl

            .DataSource = ds.Tables(0).DefaultView
            .DataValueField = strValueField
            .DataTextField = strTextField
            .DataBind()

            If blnSelectBelow Then
                .Items.Insert(0, New ListItem("{ Select Below }", "0"))
            End If

            If intListValue = 0 Then
            Else
                intIndex = .Items.IndexOf(oListControl.Items.FindByValue(intListValue.ToString))
                If intIndex <> -1 Then
                    .SelectedIndex = intIndex
                End If
            End If

        End With

        ds.Dispose()
        ds = Nothing

        Return True


    End Function

    Public Function AddALLOption(ByVal oListControl As HtmlSelect, ByVal intListValue As Integer, ByVal intParentListValue As Integer) As Boolean

        Dim intIndex As Integer = 0

        With oListControl

            ' A parent value of -1 replaces the whole list with a single ALL entry. Otherwise ALL
            ' is inserted at index 1, after the first item, so the list must already hold at least
            ' one item, such as the Select Below entry.
            If intParentListValue = -1 Then
                .Items.Clear()
                .Items.Insert(0, New ListItem("[ ALL ]", "-1"))
            Else
                .Items.Insert(1, New ListItem("[ ALL ]", "-1"))
            End If
           
            ' Only -1 triggers selection, and it picks the ALL entry just added.
            If intListValue = -1 Then
                intIndex = .Items.IndexOf(oListControl.Items.FindByValue(intListValue.ToString))
                If intIndex <> -1 Then
                    .SelectedIndex = intIndex
                End If
            End If

        End With

        Return True
        
    End Function

    ''' <summary>
    ''' tmpPage is late-bound, so any object with Response.Write works. Failures, including a
    ''' missing member, are swallowed.
    ''' </summary>
    Public Sub CloseThisWindow(tmpPage)

        Try
            tmpPage.Response.Write("<script>top.window.close();</script>")
        Catch ex As Exception
            'DO Nothing
        End Try

    End Sub

    Public Sub CloseThisWindowRefreshParent(tmpPage)

        Try
            ' The call to the opener's cmdRefresh is wrapped in a script try block, so the window
            ' still closes when there is no opener or no such function.
            tmpPage.Response.Write("<script>try { window.opener.cmdRefresh(); } catch(err){} top.window.close();</script>")
        Catch ex As Exception
            'DO Nothing
        End Try

    End Sub

End Class

Public Class TableLogging

    Public Class LogEntity
        Inherits TableEntity

        Private _LogMessage As String
        Public Property LogMessage() As String
            Get
                Return _LogMessage
            End Get
            Set(ByVal value As String)
                _LogMessage = value
            End Set
        End Property

        Private _LogDate As Date
        Public Property LogDate() As Date
            Get
                Return _LogDate
            End Get
            Set(ByVal value As Date)
                _LogDate = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Throws if the connection string cannot be parsed or a storage call fails; otherwise returns
    ''' True.
    ''' </summary>
    Public Shared Function WriteToTable(ByVal storageConnectionString As String, ByVal storageTable As String, ByVal logMessage As String) As Boolean

        Dim oTable As CloudTable

        oTable = CloudStorageAccount.Parse(storageConnectionString).CreateCloudTableClient().GetTableReference(storageTable)
        oTable.CreateIfNotExists()

        ' RowKey is the UTC tick count, while the partition key uses the local long time string.
        ' Entries logged at the same clock second, on any day, therefore share a partition and are
        ' ordered by ticks within it.
        Dim dblTicks As Long = Now().ToUniversalTime.Ticks
        Dim runcommand As New LogEntity() With {.PartitionKey = "Log Entry - " & Now().ToLongTimeString, .RowKey = dblTicks.ToString, .LogDate = Now(), .LogMessage = logMessage}

        ' With InsertOrReplace, two entries with the same partition and tick overwrite each other
        ' instead of failing.
        Dim oinsert As TableOperation = TableOperation.InsertOrReplace(runcommand)
        oTable.Execute(oinsert)

        Return True

    End Function


End Class

Public Class colourpalette
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

#End Region

    ''' <summary>
    ''' These public fields are set in Page_Load before Page.DataBind runs.
    ''' </summary>
    Public intAlertID As Integer
    Public strAlertColour As String


    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'This method call is required by the Web Form Designer
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here
        intAlertID = 0
        strAlertColour = ""

        ' The values are reset on every request but filled and bound only on the first, so a
        ' postback leaves them at 0 and an empty string.
        If Page.IsPostBack = False Then

            ' A non-numeric or missing aid leaves the ID at 0.
            If IsNumeric(Request.QueryString("aid")) Then
                intAlertID = Request.QueryString("aid")
            End If

            strAlertColour = Trim(Request.QueryString("cval"))

            ' An empty or missing cval falls back to FFFFFF.
            If strAlertColour = "" Then
                strAlertColour = "FFFFFF"
            End If
            
            ' Binding runs after both fields are set, so binding expressions on the page see the
            ' final values.
            Page.DataBind()

        End If


    End Sub


End Class
