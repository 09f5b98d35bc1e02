' Lists the key sets of one queue and handles form posts that add or update, delete or copy them.
' A request carrying a body is treated as a command: Page_Load reads the form fields and calls
' Copy_QueueKeysSets, Delete_KeySet or Add_KeySet. It then redirects to keysets.aspx for the same
' queue, so the page reloads as a plain GET. A request without a body runs Show_KeySets, which
' binds dgKeySets and sets column headers from system labels. CheckTemplate fills each row's
' labels and click handlers while it binds.
Imports BelroLor.AppConfiguration
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI.WebControls

Public Class keysets
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' SQL text used by Show_KeySets; Delete_KeySet and Add_KeySet build their SQL in local
    ''' variables of the same name.
    ''' </summary>
    Dim strSQL As String = String.Empty

    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Supplies the SysLabels that become the grid's column headers in Show_KeySets.
    ''' </summary>
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intQueueID As Integer = 0
        Dim intSourceQueueID As Integer = 0
        Dim strKeyError As String = String.Empty

        Dim intKeySetID, intKey1, intKey2, intKey3, intKeyPriority, intTemplateID, intUpdateTemplateID As Integer
        Dim strKeyMessage As String = String.Empty
        Dim blnReturn As Boolean = False

        Dim bDeleteMode As Boolean = False


        blnReturn = False

        ' A non-empty body means the form was posted; an empty one means a normal view of the
        ' list.
        If Request.TotalBytes <> 0 Then

            ' These fields go straight through CInt, so each must be present and numeric or CInt
            ' throws. By contrast, sourcequeueid, delmode and keysetid are tested with IsNumeric
            ' first and keep 0 or False when absent.
            intQueueID = CInt(Request.Form("queueid"))


            intKey1 = CInt(Request.Form("key1"))
            intKey2 = CInt(Request.Form("key2"))
            intKey3 = CInt(Request.Form("key3"))
            intKeyPriority = CInt(Request.Form("priority"))

            intTemplateID = CInt(Request.Form("templateid"))
            intUpdateTemplateID = CInt(Request.Form("updatetemplateid"))

            strKeyMessage = Request.Form("message")

            If IsNumeric(Request.Form("sourcequeueid")) Then

                intSourceQueueID = CInt(Request.Form("sourcequeueid"))

            End If


            ' The message is cut to its first 500 characters before it reaches Add_KeySet.
            If Len(strKeyMessage) > 500 Then

                strKeyMessage = Mid(strKeyMessage, 1, 500)

            End If

            If IsNumeric(Request.Form("delmode")) Then

                If CInt(Request.Form("delmode")) = 1 Then

                    bDeleteMode = True

                End If

            End If

            If IsNumeric(Request.Form("keysetid")) Then

                intKeySetID = CInt(Request.Form("keysetid"))

            End If


            ' Only one action runs per post, in this priority: a positive source queue triggers a
            ' copy. Otherwise delmode 1 deletes, and anything else adds or updates the posted
            ' keys.
            If intSourceQueueID > 0 Then

                Call Copy_QueueKeysSets(intQueueID, intSourceQueueID)

            Else

                If Not bDeleteMode Then

                    Call Add_KeySet(intQueueID, intKey1, intKey2, intKey3, intKeyPriority, intTemplateID, intUpdateTemplateID, strKeyMessage)

                Else

                    ' If keysetid was missing or non-numeric, intKeySetID is still 0 here.
                    Call Delete_KeySet(intKeySetID)

                End If

            End If


            ' Redirecting after the change means a browser refresh reloads the list rather than
            ' repeating the post.
            Response.Redirect("keysets.aspx?queueid=" & intQueueID.ToString())

        Else

            ' On a plain view, queueid must be numeric; it selects the queue whose key sets are
            ' listed.
            intQueueID = CInt(Request.QueryString("queueid"))
            strKeyError = Trim(Request.QueryString("keyerror"))

            Call Show_KeySets(intQueueID)

            Page.DataBind()

        End If

    End Sub

    ''' <summary>
    ''' Copies the key sets of intSourceQueueID into intQueueID through the sp_CopyQueueKeys stored
    ''' procedure. It returns the count ExecuteNonQuery reports, which Page_Load does not use.
    ''' </summary>
    Public Function Copy_QueueKeysSets(ByVal intQueueID As Integer, ByVal intSourceQueueID As Integer) As Integer

        Dim objDB As New SqlDatabase(strConnect)
        Dim objSPCmd As System.Data.Common.DbCommand

        Dim intReturn As Integer = 0

        objSPCmd = objDB.GetStoredProcCommand("sp_CopyQueueKeys")

        objDB.AddInParameter(objSPCmd, "SourceQueueID", SqlDbType.Int, intSourceQueueID)
        objDB.AddInParameter(objSPCmd, "TargetQueueID", SqlDbType.Int, intQueueID)

        intReturn = objDB.ExecuteNonQuery(objSPCmd)

        objSPCmd.Dispose()
        objSPCmd = Nothing

        Return (intReturn)

    End Function

    ''' <summary>
    ''' Deletes one key set by ID and returns True whether or not a row was removed.
    ''' </summary>
    Public Function Delete_KeySet(ByVal intKeySetID As Integer) As Boolean

        Dim objDB As SqlDatabase

        Dim strSQL As String

        objDB = New SqlDatabase(strConnect)

        strSQL = "DELETE FROM tbl_QueueKeySets WHERE KeySetID = " & intKeySetID.ToString()

        objDB.ExecuteNonQuery(CommandType.Text, strSQL)

        Return (True)

    End Function


    ''' <summary>
    ''' Binds every key set of the queue to dgKeySets along with its key names and template names.
    ''' Left joins keep key sets whose key IDs have no matching key row, leaving those names null.
    ''' The two subqueries return null when a template ID has no template. Rows sort by primary,
    ''' then secondary, then tertiary key name, and the function returns True in every case.
    ''' </summary>
    Public Function Show_KeySets(ByVal intQueueID As Integer) As Boolean
        '******* start of code changed to include Key 3
        '******* start of code added 17/05/2006
        strSQL = "SELECT tbl_QueueKeySets.QueueID, tbl_QueueKeySets.KeySetID, tbl_QueueKeySets.PrimaryKeyID, " & _
                    "tbl_QueueKeySets.SecondaryKeyID, tbl_QueueKeySets.TertiaryKeyID, tbl_QueueKeySets.Priority,  tbl_QueueKeySets.TemplateID, " & _
                    "tbl_QueueKeySets.UpdateTemplateID, tbl_PrimaryKeys.PrimaryKey, tbl_SecondaryKeys.SecondaryKey, " & _
                    "tbl_TertiaryKeys.TertiaryKey, (SELECT TemplateName from tbl_CallTemplates WHERE TemplateID = tbl_QueueKeySets.TemplateID) AS TemplateName, " & _
                    "(SELECT TemplateName from tbl_CallUpdateTemplates WHERE TemplateID = tbl_QueueKeySets.UpdateTemplateID) AS UpdateTemplateName " & _
                    "FROM tbl_QueueKeySets " & _
                    "LEFT OUTER JOIN tbl_PrimaryKeys ON tbl_QueueKeySets.PrimaryKeyID = tbl_PrimaryKeys.PrimaryKeyID " & _
                    "LEFT OUTER JOIN tbl_SecondaryKeys ON tbl_QueueKeySets.SecondaryKeyID = tbl_SecondaryKeys.SecondaryKeyID " & _
                    "LEFT OUTER JOIN tbl_TertiaryKeys ON tbl_QueueKeySets.TertiaryKeyID = tbl_TertiaryKeys.TertiaryKeyID " & _
                    "WHERE QueueID = " & intQueueID.ToString() & " ORDER BY PrimaryKey, SecondaryKey, TertiaryKey"


        '******* end of code added 17/05/2006


        Dim objDB As New SqlDatabase(strConnect)

        Dim ds As New DataSet

        ds = objDB.ExecuteDataSet(CommandType.Text, strSQL)

        dgKeySets.GridLines = GridLines.None

        dgKeySets.DataSource = ds.Tables(0).DefaultView
        dgKeySets.DataBind()

        ds.Dispose()
        ds = Nothing

        ' Header texts come from configurable system labels; column 0 keeps its markup header, and
        ' column 5 gets ' Template' appended to its label.
        dgKeySets.Columns(1).HeaderText = CType(oGlobalSettings.SysLabels("SysLabel12"), String)
        dgKeySets.Columns(2).HeaderText = CType(oGlobalSettings.SysLabels("SysLabel13"), String)
        dgKeySets.Columns(3).HeaderText = CType(oGlobalSettings.SysLabels("SysLabel14"), String)
        dgKeySets.Columns(4).HeaderText = CType(oGlobalSettings.SysLabels("SysLabel11"), String)
        dgKeySets.Columns(5).HeaderText = CType(oGlobalSettings.SysLabels("SysLabel1"), String) & " Template"

        Return (True)

    End Function

    '******* start of code changed to include Key 3
    Public Function Add_KeySet(ByVal intQueueID As Integer, ByVal intPrimaryKeyID As Integer, ByVal intSecondaryKeyID As Integer, ByVal intTertiaryKeyID As Integer, ByVal intPriority As Integer, ByVal intTemplateID As Integer, ByVal intUpdateTemplateID As Integer, ByVal strMessage As String) As Boolean

        ' Upserts a key set. A row is matched on queue plus the three key IDs; when one is found,
        ' its priority, message and templates are updated, otherwise a new row is inserted.
        ' Returns True when an existing row was updated and False when one was inserted.
        Dim strInsertColumns As String = ""
        Dim strInsertValues As String = ""

        Dim strSQL As String = ""

        Dim intKeySetID As Integer = 0

        '******* start of code added 02/04/2007
        Dim blnFound As Boolean = False


        ' All three key IDs must match, so a key set that differs only in its tertiary key counts
        ' as a new row.
        strSQL = "SELECT KeySetID FROM tbl_QueueKeySets WHERE (QueueID = " & intQueueID.ToString() & " AND " & _
                    "PrimaryKeyID = " & intPrimaryKeyID.ToString() & " AND SecondaryKeyID = " & intSecondaryKeyID.ToString() & " AND " & _
                    "TertiaryKeyID = " & intTertiaryKeyID.ToString() & ")"


        Dim objDB As New SqlDatabase(strConnect)
        Dim objKSRecord As SqlDataReader

        objKSRecord = objDB.ExecuteReader(CommandType.Text, strSQL)


        ' Only the first matching row is read, so only that KeySetID is updated.
        If objKSRecord.Read Then

            blnFound = True
            intKeySetID = CInt(objKSRecord("KeySetID"))

        End If

        objKSRecord.Close()
        objKSRecord = Nothing

        '***************
        'if record does not exist then insert
        '************************

        If Not blnFound Then

            strInsertColumns = "(QueueID, PrimaryKeyID, SecondaryKeyID, TertiaryKeyID, Priority, Message, TemplateID, UpdateTemplateID)"
            strInsertValues = "(" & intQueueID.ToString & ", " & intPrimaryKeyID.ToString() & ", " & intSecondaryKeyID.ToString() & ", " & intTertiaryKeyID.ToString() & ", " & intPriority.ToString() & ", @Message, " & intTemplateID.ToString() & ", " & intUpdateTemplateID.ToString() & ")"

            strSQL = "INSERT INTO tbl_QueueKeySets " & strInsertColumns & " VALUES " & strInsertValues

        Else

            strSQL = "UPDATE tbl_QueueKeySets Set Priority = " & intPriority.ToString() & ", Message = @Message, " & _
                        "TemplateID = " & intTemplateID.ToString() & ", UpdateTemplateID = " & intUpdateTemplateID.ToString() & " " & _
                        "WHERE KeySetID = " & intKeySetID.ToString()

        End If

        ' The message travels as the @Message parameter in both the insert and the update; a null
        ' message is stored as an empty string.
        Dim objCmd As System.Data.Common.DbCommand = objDB.GetSqlStringCommand(strSQL)
        objDB.AddInParameter(objCmd, "Message", SqlDbType.NVarChar, If(strMessage, ""))
        objDB.ExecuteNonQuery(objCmd)
        objCmd.Dispose()

        objDB = Nothing

        Return (blnFound)

    End Function

    ''' <summary>
    ''' Runs for each grid item during binding and changes only data rows. It reads the row's IDs,
    ''' using 0 for nulls, and attaches client click handlers that carry them. It also fills the
    ''' template name, update template name and priority labels.
    ''' </summary>
    Public Sub CheckTemplate(ByVal objSender As System.Object, ByVal objArgs As DataGridItemEventArgs)

        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim objRowView As DataRowView
            objRowView = objArgs.Item.DataItem

            Dim intQueueID, intPrimaryKeyID, intSecondaryKeyID, intTertiaryKeyID As Integer
            Dim intKeySetID As Integer
            Dim strPriority As String

            Dim intPriority As Integer = 0

            Dim intTemplateID As Integer = 0
            Dim intUpdateTemplateID As Integer = 0


            intQueueID = 0
            intPrimaryKeyID = 0
            intSecondaryKeyID = 0
            intTertiaryKeyID = 0
            intKeySetID = 0
            ' Stays N/A when Priority is null or 0.
            strPriority = "N/A"
            intTemplateID = 0

            If Not IsDBNull(objRowView("KeySetID")) Then

                intKeySetID = CInt(objRowView("KeySetID"))

            End If


            If Not IsDBNull(objRowView("QueueID")) Then

                intQueueID = CInt(objRowView("QueueID"))

            End If

            If Not IsDBNull(objRowView("PrimaryKeyID")) Then

                intPrimaryKeyID = CInt(objRowView("PrimaryKeyID"))

            End If

            If Not IsDBNull(objRowView("SecondaryKeyID")) Then

                intSecondaryKeyID = CInt(objRowView("SecondaryKeyID"))

            End If

            If Not IsDBNull(objRowView("TertiaryKeyID")) Then

                intTertiaryKeyID = CInt(objRowView("TertiaryKeyID"))

            End If

            If Not IsDBNull(objRowView("Priority")) Then

                intPriority = CInt(objRowView("Priority"))

                If intPriority = 0 Then

                    strPriority = "N/A"

                Else

                    strPriority = intPriority.ToString

                End If

            End If

            If Not IsDBNull(objRowView("TemplateID")) Then

                intTemplateID = CInt(objRowView("TemplateID"))

            End If


            If Not IsDBNull(objRowView("UpdateTemplateID")) Then

                intUpdateTemplateID = CInt(objRowView("UpdateTemplateID"))

            End If


            'define the onclick and ondblclick javascripts here, passing in the QueueID to the client event
            objArgs.Item.Attributes("onclick") = "cmdRecordClick(this, '" & intQueueID.ToString & "', '" & intTemplateID.ToString & "', '" & intPrimaryKeyID.ToString() & "', '" & intSecondaryKeyID.ToString() & "', '" & intTertiaryKeyID.ToString() & "', '" & intPriority.ToString() & "', '" & intTemplateID.ToString() & "', '" & intUpdateTemplateID & "');"
            ' Like the onclick above, this handler gets arguments in a fixed order: queue ID,
            ' template ID, then the primary, secondary and tertiary key IDs. After those come
            ' priority, template ID again and update template ID. Nulls arrive as '0', and
            ' priority arrives as its number, never 'N/A'.
            objArgs.Item.Attributes("ondblclick") = "cmdRecordDblClick(this, '" & intQueueID.ToString & "', '" & intTemplateID.ToString & "', '" & intPrimaryKeyID.ToString() & "', '" & intSecondaryKeyID.ToString() & "', '" & intTertiaryKeyID.ToString() & "', '" & intPriority.ToString() & "', '" & intTemplateID.ToString() & "', '" & intUpdateTemplateID & "');"

            Dim labelTemplateName As Label

            'find a control on the page to bind to

            labelTemplateName = CType(objArgs.Item.FindControl("lblTemplateName"), Label)

            ' A null name, e.g. a template ID with no matching template, leaves the label's markup
            ' text in place.
            If Not IsDBNull(objRowView("TemplateName")) Then

                labelTemplateName.Text = CStr(objRowView("TemplateName"))

            End If


            labelTemplateName = CType(objArgs.Item.FindControl("lblUpdateTemplateName"), Label)

            If Not IsDBNull(objRowView("UpdateTemplateName")) Then

                labelTemplateName.Text = CStr(objRowView("UpdateTemplateName"))

            End If

            ' The same variable is reused for the priority label.
            labelTemplateName = CType(objArgs.Item.FindControl("lblPriority"), Label)

            labelTemplateName.Text = strPriority

        End If

    End Sub

End Class
