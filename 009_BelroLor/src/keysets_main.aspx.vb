' Builds the first-request view of one queue's key set, using query-string IDs for a queue, three
' key levels, a priority and two templates. Page_Load reads those IDs, enables the add button only
' for administrators, and fills in the queue name and the stored message. It then sets the caption
' labels and calls one Set_ method per list. Each Set_ method queries a lookup table, binds the
' rows, puts a "{ Select Below }" item with value "0" on top, and reselects the incoming ID when
' it is non-zero and present. The methods share the strSQL and strConnect fields, and a postback
' runs none of this loading.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Partial Public Class keysets_main
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared query text that each method overwrites just before running its own query, so its
    ''' value only matters inside one call.
    ''' </summary>
    Dim strSQL As String
    ''' <summary>
    ''' Read once when the page object is created; every query method builds its SqlDatabase from
    ''' this string, while the security check is given the connection string from oGlobalSettings
    ''' instead.
    ''' </summary>
    Dim strConnect as string = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim oSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Supplies the security check's connection string and the caption texts looked up by key in
    ''' SysLabels.
    ''' </summary>
    public oGlobalSettings as new AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Backing value for QueueID; it stays 0 unless Page_Load assigns it on the first request.
    ''' </summary>
    Private _intQueueID as integer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        ' All loading below happens on the first request only; on a postback this method changes
        ' no label or list.
        If Not (Page.IsPostBack) Then

            ' queueid is converted when it is assigned to an Integer, so the IsNumeric test that
            ' follows checks that converted number, not the raw query-string text.
            Dim intQueueID as integer = Request.QueryString("queueid")
            If IsNumeric(intQueueID) Then
                Me.QueueID = intQueueID
            End If

            ' Each remaining parameter falls back to 0 when absent or not numeric, for example
            ' key1=abc gives intKey1 = 0; 0 later means no preselection in a list and matches only
            ' rows stored with ID 0 in the message lookup.
            Dim intKey1 as Integer
            If IsNumeric(Request.QueryString("key1")) Then
                intKey1 = Request.QueryString("key1")
            else
                intKey1 = 0
            End If
            Dim intKey2 as Integer
            If IsNumeric(Request.QueryString("key2")) Then
                intKey2 = Request.QueryString("key2")
            else
                intKey2 = 0
            End If
            Dim intKey3 as Integer
            If IsNumeric(Request.QueryString("key3")) Then
                intKey3 = Request.QueryString("key3")
            else
                intKey3 = 0
            End If
            Dim intPriority as Integer
            If IsNumeric(Request.QueryString("priority")) Then
                intPriority = Request.QueryString("priority")
            else
                intPriority = 0
            End If

            Dim intTemplateID as Integer
            If IsNumeric(Request.QueryString("templateid")) Then
                intTemplateID = Request.QueryString("templateid")
            else
                intTemplateID = 0
            End If
            Dim intUpdateTemplateID as Integer
            If IsNumeric(Request.QueryString("updatetemplateid")) Then
                intUpdateTemplateID = Request.QueryString("updatetemplateid")
            else
                intUpdateTemplateID = 0
            End If

            ' Off by default, so it stays disabled if RunCheck fails or the user is not an
            ' administrator; only both checks passing enable it.
            btnAdd.Disabled = True
            If oSecurityCheck.RunCheck = True Then
                If oSecurityCheck.IsAdministrator = True Then
                    btnAdd.Disabled = False
                End If
            End If

            Set_QueueDetails(intQueueID)
            ' Looked up with the same IDs that preselect the key lists below, so the message and
            ' the selections describe the same combination.
            txtMessage.value = Get_KeySetMessage(intQueueID, intKey1, intKey2, intKey3)

            ' Caption texts come from configured system labels by key; the sixth caption gets "
            ' Template" appended.
            lblCustLabel1.text = oGlobalSettings.SysLabels("SysLabel8")
            lblCustLabel2.text = oGlobalSettings.SysLabels("SysLabel12")
            lblCustLabel3.text = oGlobalSettings.SysLabels("SysLabel13")
            lblCustLabel4.text = oGlobalSettings.SysLabels("SysLabel14")
            lblCustLabel5.text = oGlobalSettings.SysLabels("SysLabel11")
            lblCustLabel6.text = oGlobalSettings.SysLabels("SysLabel1") & " Template"

            ' Runs the page-wide binding before the lists are filled, so each list's own DataBind,
            ' placeholder insert and selection happen after it.
            Page.DataBind

            Set_PrimaryKeys(intKey1)
            Set_SecondaryKeys(intKey2)
            Set_TertiaryKeys(intKey3)
            Set_Priorities(intPriority)
            Set_CallTemplates(intTemplateID)
            Set_UpdateTemplates(intUpdateTemplateID)

            ' Filled last, from a query that leaves out the current queue.
            Set_SourceQueues(intQueueID)

        End If

    End Sub

    ''' <summary>
    ''' Shows the queue's name; a NULL name blanks the label, and when no row matches the label
    ''' keeps its existing text. Always returns True.
    ''' </summary>
    Function Set_QueueDetails(byval intQueueID as Integer) as Boolean

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim reader As SqlClient.SqlDataReader

        strSQL = "Select QueueName From tbl_Queues Where QueueID = " & intQueueID.ToString()
        reader = db.ExecuteReader(CommandType.Text, strSQL)
        If reader.Read = True Then
            If IsDBNull(reader("QueueName")) = False Then
                Me.lblQueueName.Text = reader("QueueName")
            else
                Me.lblQueueName.Text = ""
            End If
        End If

        reader.Close
        reader = nothing
        Return True

    End Function


    ''' <summary>
    ''' Lists every queue except intCurrentQueueID, sorted by name, with the placeholder on top;
    ''' with queue 4 current, the query ends "WHERE QueueID NOT IN(4) ORDER BY QueueName". Always
    ''' returns True.
    ''' </summary>
    Function Set_SourceQueues(byval intCurrentQueueID as Integer) as Boolean

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dsData As DataSet
        dsData = New DataSet

        strSQL = "Select tbl_Queues.QueueID, tbl_Queues.QueueName " & _
                 "FROM tbl_Queues " & _
                 "WHERE QueueID NOT IN(" & intCurrentQueueID.ToString() & ") " & _
                 "ORDER BY QueueName"
        dsData = db.ExecuteDataSet(CommandType.Text, strSQL)

        lstSourceQueues.datasource = dsData.tables(0).defaultview
        lstSourceQueues.DataValueField = "QueueID"
        lstSourceQueues.DataTextField = "QueueName"
        lstSourceQueues.DataBind

        ' Inserted after DataBind, because binding replaces the item list unless
        ' AppendDataBoundItems is set; its value "0" is also the default used when an ID is
        ' absent.
        lstSourceQueues.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        dsData.Dispose
        dsData = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Binds the primary key list and preselects intListVal. The five Set_ methods that follow
    ''' repeat the same bind, placeholder and preselect steps, each against its own table and list,
    ''' and all return True.
    ''' </summary>
    Function Set_PrimaryKeys(Byval intListVal as Integer) as Boolean

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dsData As DataSet
        Dim intIndex as Integer

        dsData = New DataSet

        strSQL = "Select tbl_PrimaryKeys.PrimaryKeyID, " & _
                 "tbl_PrimaryKeys.PrimaryKey " & _
                 "FROM tbl_PrimaryKeys " & _
                 "ORDER BY PrimaryKey"
        dsData = db.ExecuteDataSet(CommandType.Text, strSQL)

        lstPrimaryKeys.datasource = dsData.tables(0).defaultview
        lstPrimaryKeys.DataValueField = "PrimaryKeyID"
        lstPrimaryKeys.DataTextField = "PrimaryKey"
        lstPrimaryKeys.DataBind

        ' Must come before the search below, because this insert shifts every bound item down by
        ' one index.
        lstPrimaryKeys.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        dsData.Dispose
        dsData = Nothing

        ' 0 is skipped as the placeholder's value. With rows for IDs 3 and 7 bound in that order,
        ' intListVal 7 finds index 2. An ID missing from the table makes FindByValue return
        ' Nothing and IndexOf return -1, so the current selection is left unchanged.
        If intListVal <> 0 Then
            intIndex = lstPrimaryKeys.Items.IndexOf(lstPrimaryKeys.Items.FindByValue(intListVal.ToString()))
            If intIndex <> -1 Then
                lstPrimaryKeys.SelectedIndex = intIndex
            End If
        End If

        Return True

    End Function

    Function Set_SecondaryKeys(Byval intListVal as Integer) as Boolean

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dsData As DataSet
        Dim intIndex as Integer

        dsData = New DataSet

        strSQL = "Select tbl_SecondaryKeys.SecondaryKeyID, " & _
                 "tbl_SecondaryKeys.SecondaryKey " & _
                 "FROM tbl_SecondaryKeys " & _
                 "ORDER BY SecondaryKey"
        dsData = db.ExecuteDataSet(CommandType.Text, strSQL)

        lstSecondaryKeys.datasource = dsData.tables(0).defaultview
        lstSecondaryKeys.DataValueField = "SecondaryKeyID"
        lstSecondaryKeys.DataTextField = "SecondaryKey"
        lstSecondaryKeys.DataBind

        lstSecondaryKeys.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        dsData.Dispose
        dsData = Nothing

        ' Same selection rule as the primary list: only a non-zero ID that exists in the bound
        ' items changes the selection.
        If intListVal <> 0 Then
            intIndex = lstSecondaryKeys.Items.IndexOf(lstSecondaryKeys.Items.FindByValue(intListVal.ToString()))
            If intIndex <> -1 Then
                lstSecondaryKeys.SelectedIndex = intIndex
            End If
        End If

        Return True

    End Function

    Function Set_TertiaryKeys(Byval intListVal as Integer) as Boolean

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dsData As DataSet
        Dim intIndex as Integer

        dsData = New DataSet

        strSQL = "Select tbl_TertiaryKeys.TertiaryKeyID, " & _
                 "tbl_TertiaryKeys.TertiaryKey " & _
                 "FROM tbl_TertiaryKeys " & _
                 "ORDER BY TertiaryKey"
        dsData = db.ExecuteDataSet(CommandType.Text, strSQL)

        lstTertiaryKeys.datasource = dsData.tables(0).defaultview
        lstTertiaryKeys.DataValueField = "TertiaryKeyID"
        lstTertiaryKeys.DataTextField = "TertiaryKey"
        lstTertiaryKeys.DataBind

        lstTertiaryKeys.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        dsData.Dispose
        dsData = Nothing

        ' Same selection rule as the primary list: only a non-zero ID that exists in the bound
        ' items changes the selection.
        If intListVal <> 0 Then
            intIndex = lstTertiaryKeys.Items.IndexOf(lstTertiaryKeys.Items.FindByValue(intListVal.ToString()))
            If intIndex <> -1 Then
                lstTertiaryKeys.SelectedIndex = intIndex
            End If
        End If


        Return True

    End Function

     Function Set_Priorities(Byval intListVal as Integer) as Boolean

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dsData As DataSet
        Dim intIndex as Integer

        dsData = New DataSet

        ' Ordered by PriorityID rather than by description, so the list follows the numeric ID
        ' order.
        strSQL = "Select tbl_Priority.PriorityID, " & _
                 "tbl_Priority.PriorityDesc " & _
                 "FROM tbl_Priority " & _
                 "ORDER BY PriorityID"
        dsData = db.ExecuteDataSet(CommandType.Text, strSQL)

        lstPriority.datasource = dsData.tables(0).defaultview
        lstPriority.DataValueField = "PriorityID"
        lstPriority.DataTextField = "PriorityDesc"
        lstPriority.DataBind

        lstPriority.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        dsData.Dispose
        dsData = Nothing

        If intListVal <> 0 Then
            intIndex = lstPriority.Items.IndexOf(lstPriority.Items.FindByValue(intListVal.ToString()))
            If intIndex <> -1 Then
                lstPriority.SelectedIndex = intIndex
            End If
        End If


        Return True

    End Function

    Function Set_CallTemplates(Byval intListVal as Integer) as Boolean

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dsData As DataSet
        Dim intIndex as Integer

        dsData = New DataSet

        ' Call template IDs come from tbl_CallTemplates, a different table from the one
        ' Set_UpdateTemplates reads, so the same number can name different templates in the two
        ' lists.
        strSQL = "Select tbl_CallTemplates.TemplateID, " & _
                 "tbl_CallTemplates.TemplateName " & _
                 "FROM tbl_CallTemplates " & _
                 "ORDER BY TemplateName"
        dsData = db.ExecuteDataSet(CommandType.Text, strSQL)

        lstCallTemplates.datasource = dsData.tables(0).defaultview
        lstCallTemplates.DataValueField = "TemplateID"
        lstCallTemplates.DataTextField = "TemplateName"
        lstCallTemplates.DataBind

        lstCallTemplates.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        dsData.Dispose
        dsData = Nothing

        If intListVal <> 0 Then
            intIndex = lstCallTemplates.Items.IndexOf(lstCallTemplates.Items.FindByValue(intListVal.ToString()))
            If intIndex <> -1 Then
                lstCallTemplates.SelectedIndex = intIndex
            End If
        End If


        Return True

    End Function


    Function Set_UpdateTemplates(Byval intListVal as Integer) as Boolean

        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim dsData As DataSet
        Dim intIndex as Integer

        dsData = New DataSet

        ' Same steps as Set_CallTemplates, but reading tbl_CallUpdateTemplates into
        ' lstUpdateTemplates.
        strSQL = "SELECT tbl_CallUpdateTemplates.TemplateID, " & _
                 "tbl_CallUpdateTemplates.TemplateName " & _
                 "FROM tbl_CallUpdateTemplates " & _
                 "ORDER BY TemplateName"
        dsData = db.ExecuteDataSet(CommandType.Text, strSQL)

        lstUpdateTemplates.datasource = dsData.tables(0).defaultview
        lstUpdateTemplates.DataValueField = "TemplateID"
        lstUpdateTemplates.DataTextField = "TemplateName"
        lstUpdateTemplates.DataBind

        lstUpdateTemplates.Items.Insert(0, New ListItem("{ Select Below }", "0"))

        dsData.Dispose
        dsData = Nothing

        If intListVal <> 0 Then
            intIndex = lstUpdateTemplates.Items.IndexOf(lstUpdateTemplates.Items.FindByValue(intListVal.ToString()))
            If intIndex <> -1 Then
                lstUpdateTemplates.SelectedIndex = intIndex
            End If
        End If


        Return True

    End Function

    ''' <summary>
    ''' Returns the message stored for this exact queue and three-key combination, or an empty
    ''' string when no row matches or Message is NULL. If several rows match, TOP 1 takes one, and
    ''' with no ORDER BY no particular row is chosen.
    ''' </summary>
    Function Get_KeySetMessage(byval intQueueID as integer, byval intKey1 as integer, byval intKey2 as integer, byval intKey3 as integer) as String

        Dim strMessage as String = ""
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim reader As SqlClient.SqlDataReader
        strSQL = "SELECT TOP 1 Message FROM tbl_QueueKeySets WHERE QueueID = " & intQueueID.ToString() & " AND " & _
                 " PrimaryKeyID = " & intKey1.ToString() & " AND " & _
                 " SecondaryKeyID = " & intKey2.ToString() & " AND " & _
                 " TertiaryKeyID = " & intKey3.ToString()

        reader = db.ExecuteReader(CommandType.Text, strSQL)

        ' strMessage keeps its empty initial value unless a row is read and its Message is not
        ' NULL.
        If reader.Read = True Then
            If IsDbNull(reader("Message")) = False Then
                strMessage = reader("Message")
            End If
        End If


        reader.Close()
        reader = Nothing
        db = Nothing

        Return strMessage

    End Function

    ''' <summary>
    ''' Set from the query string only on the first request; on later requests it reads 0 unless
    ''' something else assigns it.
    ''' </summary>
    Public Property QueueID() As Integer
        Get
            Return _intQueueID
        End Get
        Set(value As Integer)
            _intQueueID = value
        End Set
    End Property
End Class
