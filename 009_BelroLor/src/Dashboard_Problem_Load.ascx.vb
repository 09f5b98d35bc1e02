Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Xml

Partial Class Dashboard_Problem_Load
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' This is read each time the control is created, so every request uses the connection string
    ''' configured at that moment.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    Public oGlobalSettings As New GlobalSettings()

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The first request shows all queues, using queue 0. A postback reloads the grid for the queue
    ''' chosen in the list.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intQueueID As Integer = 0

        If Not Page.IsPostBack Then
            Call Set_Queues(intQueueID)
            Call Problem_Load(intQueueID)
            ' Leaving here stops the grid from loading twice on the first request.
            Exit Sub
        End If

        ' A blank or non-numeric selection falls back to 0, meaning all queues.
        If IsNumeric(lstQueues.SelectedValue) Then
            intQueueID = lstQueues.SelectedValue
        Else
            intQueueID = 0
        End If

        Call Problem_Load(intQueueID)
    End Sub

    Public Function Problem_Load(ByVal intQueueID As Integer) As Boolean
        Dim strSQL As String = ""
        Dim oXMLDocument As New XmlDocument
        oXMLDocument.Load(Server.MapPath("belroLorProblemData.xml"))
        Dim oXMLNodeList As XmlNodeList = oXMLDocument.GetElementsByTagName("SQLQuery")
        ' The query text is overwritten on each pass, so the last SQLQuery element wins. If none
        ' exists, the query text stays empty.
        For Each oXMLNode As XmlNode In oXMLNodeList
            strSQL = oXMLNode.InnerText

            ' For example, queue 3 turns "[intQueueID]" into "3", and all queues turns it into
            ' "0".
            strSQL = Replace(strSQL, "[intQueueID]", intQueueID)
        Next

        Dim oDB As New SqlDatabase(strConnect)
        Dim oDS As New DataSet
        oDS = oDB.ExecuteDataSet(CommandType.Text, strSQL)

        ' Only the first result table reaches the grid.
        dgProblemLoad.DataSource = oDS.Tables(0).DefaultView
        dgProblemLoad.DataBind()

        oDS.Dispose()
        oDS = Nothing

        ' Columns holds only the columns declared in markup, so the grid must declare at least
        ' two.
        dgProblemLoad.Columns(1).HeaderText = oGlobalSettings.SysLabels("SysLabel33") & " Load"
        Problem_Load = True
    End Function

    Public Function Set_Queues(ByVal intListValue As Integer) As Boolean
        Dim strSQL As String = ""
        Dim intIndex As Integer = 0

        'Instantiate database object and declare recodset object
        Dim oDB As New SqlDatabase(strConnect)
        Dim drQueues As SqlClient.SqlDataReader
        strSQL = "SELECT QueueID, QueueName FROM tbl_Queues ORDER BY QueueName"

        drQueues = oDB.ExecuteReader(CommandType.Text, strSQL)

        'Clear the queue list
        Me.lstQueues.Items.Clear()
        ' The value "0" matches the number used for all queues.
        Me.lstQueues.Items.Add(New ListItem("{ All }", "0"))

        While drQueues.Read()
            ' Integer text values let FindByValue match intListValue.ToString() below.
            Me.lstQueues.Items.Add(New ListItem(CStr(drQueues("QueueName")), CInt(drQueues("QueueID")).ToString()))
        End While

        Me.lstQueues.DataBind()

        'if lstValue is equal to zero then do not try and select an item
        If intListValue Then
            'select item in list with the value passed in
            intIndex = Me.lstQueues.Items.IndexOf(Me.lstQueues.Items.FindByValue(intListValue.ToString()))

            'if index is anything but negative 1 then the value is in the list
            If Not (intIndex = -1) Then
                'set selected index to the index of the item corresponding to the one passed in
                Me.lstQueues.SelectedIndex = intIndex
            End If
        End If

        drQueues.Close()
        drQueues = Nothing

        Set_Queues = True

    End Function
End Class
