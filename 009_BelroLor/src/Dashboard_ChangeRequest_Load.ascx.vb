Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Xml

Partial Class Dashboard_ChangeRequest_Load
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
    ''' On the first request, queue 0 selects the "{ All }" entry. On a postback, the grid follows
    ''' the queue currently chosen in the list.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intQueueID As Integer = 0

        If Not Page.IsPostBack Then
            Call Set_Queues(intQueueID)
            Call ChangeRequest_Load(intQueueID)
            ' This exit keeps the first request from binding the grid twice.
            Exit Sub
        End If

        ' A blank or non-numeric selection falls back to 0, meaning all queues.
        If IsNumeric(lstQueues.SelectedValue) Then
            intQueueID = lstQueues.SelectedValue
        Else
            intQueueID = 0
        End If

        Call ChangeRequest_Load(intQueueID)
    End Sub

    Public Function ChangeRequest_Load(ByVal intQueueID As Integer) As Boolean
        Dim strSQL As String = ""
        Dim oXMLDocument As New XmlDocument
        oXMLDocument.Load(Server.MapPath("belroLorChangeRequestData.xml"))
        Dim oXMLNodeList As XmlNodeList = oXMLDocument.GetElementsByTagName("SQLQuery")
        ' Each pass replaces the query text, so only the last SQLQuery element counts. With no
        ' such element, the query text stays empty.
        For Each oXMLNode As XmlNode In oXMLNodeList
            strSQL = oXMLNode.InnerText

            ' For example, queue 5 turns "[intQueueID]" into "5", and all queues turns it into
            ' "0".
            strSQL = Replace(strSQL, "[intQueueID]", intQueueID)
        Next

        Dim oDB As New SqlDatabase(strConnect)
        Dim oDS As New DataSet
        oDS = oDB.ExecuteDataSet(CommandType.Text, strSQL)

        ' Only the first result table is shown.
        dgChangeRequestLoad.DataSource = oDS.Tables(0).DefaultView
        dgChangeRequestLoad.DataBind()

        oDS.Dispose()
        oDS = Nothing

        ' Columns holds only the columns declared in markup, so the grid must declare at least
        ' two.
        dgChangeRequestLoad.Columns(1).HeaderText = oGlobalSettings.SysLabels("SysLabel41") & " Load"
        ChangeRequest_Load = True
    End Function

    Public Function Set_Queues(ByVal intListValue As Integer) As Boolean
        Dim strSQL As String = ""
        Dim intIndex As Integer = 0

        'Instantiate database object and declare recodset object
        Dim oDB As New SqlDatabase(strConnect)
        Dim drQueues As SqlClient.SqlDataReader
        strSQL = "SELECT QueueID, QueueName FROM tbl_Queues ORDER BY QueueName"

        drQueues = oDB.ExecuteReader(CommandType.Text, strSQL)
        Try

            'Clear the queue list
            Me.lstQueues.Items.Clear()
            ' The value "0" lines up with the queue number meaning all queues.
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

        Finally
            drQueues.Close()
            drQueues = Nothing
        End Try

        Set_Queues = True

    End Function
End Class
