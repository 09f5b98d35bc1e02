Option Explicit On
Option Strict Off

Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.HttpServerUtility
Imports System.Web.HttpSessionState
Imports System.Web.HttpApplicationState
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.Library.Shared.TIHelper

Partial Class manage_multi_mailbox
  Inherits System.Web.UI.Page

#Region " Global Variables "
  Public oGlobalSettings As New GlobalSettings
  Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
#End Region


  Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    '****************************************************************************************************
    '** CHECK SECURITY
    '****************************************************************************************************
    Dim objSecurity As New SecurityCheck
    objSecurity.ConnectionString = strConnect
    If objSecurity.RunCheck() = False Then
      ' Response.Redirect ends the response here, so the rest of Page_Load does not run for denied
      ' users.
      Response.Redirect("denied.aspx")
    Else
      'See If The User Is A Administrator 
      If objSecurity.IsAdministrator() = False Then
        Response.Redirect("denied.aspx")
      End If
    End If

    ' Grid events rebind for themselves. Postbacks only need to check for the add request.
    If Me.Page.IsPostBack = False Then
      Call BindGridView()
    Else
      ' The flag is cleared after the insert so a later postback in the same form does not add
      ' another row.
      If IsNumeric(hdnAdd.Value) AndAlso hdnAdd.Value = "1" Then
        DoItemAdd()
        hdnAdd.Value = ""
      End If
    End If

  End Sub

  Public Sub BindGridView()
    'Create instance of connection and command object
    Dim myData As New SqlDatabase(strConnect)

    'Create instance of datset object (disconnected mode)
    Dim dsData As New DataSet()

    'Retrieve the mailboxes
    Dim strQuery As String
    ' The label CASE tests the IMAP and EWS pairs before the bare MailboxAuthMode tests, so moving
    ' them down would relabel those rows as POP3. NULL ports show as 110, NULL SSL and queue as 0,
    ' and a NULL protocol shows 'POP3' but has MailProtocolID 0.
    strQuery = "Select MailboxID, MailServer, MailboxProfile, MailServerTimeout, " & _
               "MailboxAuthMode As MailboxAuthModeID, (CASE WHEN MailboxPort IS NULL THEN 110 ELSE MailboxPort END) As MailboxPort, " & _
               "(CASE WHEN MailboxSSL Is NULL THEN 0 ELSE MailboxSSL END) As MailboxSSL, " & _
               "(CASE WHEN MailboxQueueID IS NULL THEN 0 ELSE MailboxQueueID END) As QueueID, Status, " & _
               "(CASE WHEN MailProtocol = 2 AND MailboxAuthMode = 2 THEN 'AuthLogin (IMAP)' " & _
               "WHEN MailProtocol = 2 And MailboxAuthMode = 4 THEN 'CramMD5 (IMAP)' " & _
               "WHEN MailProtocol = 3 And MailboxAuthMode = 2 THEN 'AuthLogin (EWS)' " & _
               "WHEN MailboxAuthMode = 1 THEN 'APOP (POP3)' " & _
               "WHEN MailboxAuthMode = 2 THEN 'Plain (POP3)' " & _
               "WHEN MailboxAuthMode = 3 THEN 'Degrade (POP3)' " & _
               "WHEN MailboxAuthMode = 4 THEN 'AuthLogin (POP3)' " & _
               "WHEN MailboxAuthMode = 8 THEN 'CramMD5 (POP3)' " & _
               "ELSE 'None' END) As MailboxAuthMode, " & _
               "(CASE WHEN MailProtocol Is NULL THEN 0 ELSE MailProtocol END) As MailProtocolID, " & _
               "(Select CASE WHEN QueueName Is NULL THEN '' ELSE QueueName END FROM tbl_Queues Q WHERE Q.QueueID = MB.MailboxQueueID) As QueueName, " & _
               "(Case When MailProtocol = 1 Then 'POP3' WHEN MailProtocol = 2 THEN 'IMAP' WHEN MailProtocol = 3 THEN 'EWS' ELSE 'POP3' END) As MailProtocol " & _
               "FROM tbl_MailBoxes MB ORDER BY MailboxID"

    dsData = myData.ExecuteDataSet(CommandType.Text, strQuery)

    'set source of the data grid
    gvMailboxes.DataSource = dsData.Tables(0).DefaultView

    'bind the datagrid
    gvMailboxes.DataBind()

    dsData.Dispose()
    dsData = Nothing

  End Sub


  Protected Sub DoItemAdd()

    Dim dsData As DataSet
    Dim strQuery As String = String.Empty
    Dim myData = New SqlDatabase(strConnect)

    ' New rows start as POP3 on port 110, SSL off, timeout 60, auth mode 0, queue 0 and status
    ' unchecked. They cannot be saved until a queue and protocol are chosen in the edit row.
    strQuery = "INSERT INTO tbl_Mailboxes (MailServer, MailboxProfile, MailboxPassword, MailboxPort, MailboxSSL, MailboxQueueID, Status, MailServerTimeout, MailboxAuthMode, MailProtocol) " _
    & "Values(N'localhost', N'*** New Mailbox Account ***', N'', 110, 0, 0, 0, 60, 0, 1)"

    myData.ExecuteNonQuery(CommandType.Text, strQuery)

    ' Set before rebinding so the new row, the last by MailboxID, renders in edit mode.
    Me.gvMailboxes.EditIndex = myData.ExecuteDataSet(CommandType.Text, "SELECT MailboxID FROM tbl_MailBoxes").Tables(0).Rows.Count - 1
    Call Me.BindGridView()

  End Sub

  Protected Sub DoItemDelete(ByVal objSource As Object, ByVal objArgs As GridViewDeleteEventArgs)

    '****************************************************************************************************
    '** THIS IS CALLED TO DELETE THE SELECTED ITEM
    '****************************************************************************************************

    Dim dsData As DataSet
    Dim strQuery As String

    Dim row As GridViewRow = Me.gvMailboxes.Rows(objArgs.RowIndex)

    strQuery = "DELETE FROM tbl_MailBoxes WHERE MailBoxID = @MailBoxID"

    Dim myData = New SqlDatabase(strConnect)
    Dim cmdDelete As System.Data.Common.DbCommand = myData.GetSqlStringCommand(strQuery)
    ' The row's ID comes from the text of cell index 2, so that column must keep rendering
    ' MailboxID.
    myData.AddInParameter(cmdDelete, "@MailBoxID", DbType.String, row.Cells(2).Text)
    myData.ExecuteNonQuery(cmdDelete)

    'DataBind the gridview
    Call Me.BindGridView()

  End Sub


  Protected Sub DoItemEdit(ByVal objSource As Object, ByVal objArgs As GridViewEditEventArgs)

    '****************************************************************************************************
    '** THIS IS CALLED TO SET THE ITEM TO EDIT MODE
    '****************************************************************************************************

    'The index of the row that needs to be edited. The index is passed as a 
    'property of the GridViewEditEventArgs class object (i.e. e). 

    Dim iRow As Integer = objArgs.NewEditIndex

    'Set the EditItemIndex property of the DataGrid control to the 
    'index of the row that needs to be edited. For this enable the Edit, 
    'Update and Cancel linkbuttons of the row.
    gvMailboxes.EditIndex = iRow

    'You need to just bind the DataGrid control with the data source 
    'again (Refresh it) to make changes 
    Call BindGridView()

  End Sub


  Protected Sub DoItemCancel(ByVal objSource As Object, ByVal objArgs As GridViewCancelEditEventArgs)

    '****************************************************************************************************
    '** ON CANCEL (JUST DO THE SAME AS ITEM EDIT ABOVE EXCEPT WE ARE SETTING ITEM EDIT TO NOTHING)
    '****************************************************************************************************

    gvMailboxes.EditIndex = -1

    Call Me.BindGridView()

  End Sub


  Protected Sub DoItemUpdate(ByVal objSource As Object, ByVal objArgs As GridViewUpdateEventArgs)

    '****************************************************************************************************
    '** THIS IS CALLED TO SAVE THE EDITED ITEM
    '****************************************************************************************************

    Dim strQuery As String = String.Empty

    'Retrieve the row to be updated.
    'The ID of the record (also the primary key for the record) 
    '    is stored in the DataKeys property 
    '    of the GridView control.
    Dim row As GridViewRow = gvMailboxes.Rows(objArgs.RowIndex)

    Dim objEncrypt As New utils1

    Dim txtMailServer As TextBox = CType(row.FindControl("txtMailServer"), TextBox)
    Dim txtMailboxPort As TextBox = CType(row.FindControl("txtMailboxPort"), TextBox)
    Dim txtMailboxProfile As TextBox = CType(row.FindControl("txtMailboxProfile"), TextBox)
    Dim txtMailboxPassword As TextBox = CType(row.FindControl("txtMailboxPassword"), TextBox)
    Dim txtMailServerTimeout As TextBox = CType(row.FindControl("txtMailServerTimeout"), TextBox)
    Dim lstQ As DropDownList = CType(row.FindControl("lstQueue"), DropDownList)
    Dim lstAuth As System.Web.UI.HtmlControls.HtmlSelect = CType(row.FindControl("lstMailboxAuthMode"), System.Web.UI.HtmlControls.HtmlSelect)
    Dim lstProtocol As System.Web.UI.HtmlControls.HtmlSelect = CType(row.FindControl("lstMailProtocol"), System.Web.UI.HtmlControls.HtmlSelect)
    Dim chkSSL As CheckBox = CType(row.FindControl("chkMailboxSSL"), CheckBox)
    Dim chkStatus As CheckBox = CType(row.FindControl("chkMailboxStatus"), CheckBox)

    'Make sure that the mail server, profile and queue are specified
    If txtMailServer.Text <> "" And txtMailboxProfile.Text <> "" And lstQ.SelectedIndex > 0 And lstProtocol.SelectedIndex > 0 Then

      Try
        Dim myData = New SqlDatabase(strConnect)

        strQuery = "UPDATE tbl_MailBoxes SET MailboxQueueID = @MailboxQueueID, " & _
        "MailServer = @MailServer, " & _
        "MailboxProfile = @MailboxProfile , " & _
        "MailboxPort = @MailboxPort, " & _
        "MailboxSSL = @MailboxSSL, " & _
        "Status = @Status, " & _
        "MailServerTimeout = @MailServerTimeout, " & _
        "MailboxAuthMode = @MailboxAuthMode, " & _
        "MailProtocol = @MailProtocol"

        Dim strPassword As String = Nothing

        'If the current password has changed, set the new password
        If Me.hdnPasswordChange.Value = "1" Then
          ' UNPW Global Encryption
          If (Me.oGlobalSettings.UNPWDEncryption = 1 Or Me.oGlobalSettings.UNPWDEncryption = 2) Then
            ' Encrypted only when UNPWDEncryption is 1 or 2. Any other setting stores the text as
            ' typed.
            strPassword = objEncrypt.EncryptString(txtMailboxPassword.Text, "")
          Else
            strPassword = txtMailboxPassword.Text
          End If
          ' The password clause and its parameter are both guarded by hdnPasswordChange = "1".
          ' Both checks must stay in step, or the command will have a placeholder without a value
          ' or a value with no placeholder.
          strQuery += ", MailboxPassword = @MailboxPassword"
        End If

        'WHERE the MailBoxID is the same as the selected value
        strQuery += " WHERE MailboxID = @MailboxID"

        Dim cmdUpdate As System.Data.Common.DbCommand = myData.GetSqlStringCommand(strQuery)
        myData.AddInParameter(cmdUpdate, "@MailboxQueueID", DbType.Int32, lstQ.Items(lstQ.SelectedIndex).Value)
        myData.AddInParameter(cmdUpdate, "@MailServer", DbType.String, txtMailServer.Text)
        myData.AddInParameter(cmdUpdate, "@MailboxProfile", DbType.String, txtMailboxProfile.Text)
        ' Port and timeout that are not numeric are saved as 0, not rejected. IsNumeric accepts
        ' "1.5", and CInt rounds it to 2. A number too large for Int32 throws OverflowException,
        ' which the Catch below turns into the alert.
        myData.AddInParameter(cmdUpdate, "@MailboxPort", DbType.Int32, If(IsNumeric(txtMailboxPort.Text) = True, CInt(txtMailboxPort.Text), 0))
        myData.AddInParameter(cmdUpdate, "@MailboxSSL", DbType.Int32, If(chkSSL.Checked, 1, 0))
        myData.AddInParameter(cmdUpdate, "@Status", DbType.Int32, If(chkStatus.Checked, 1, 0))
        myData.AddInParameter(cmdUpdate, "@MailServerTimeout", DbType.Int32, If(IsNumeric(txtMailServerTimeout.Text) = True, CInt(txtMailServerTimeout.Text), 0))
        myData.AddInParameter(cmdUpdate, "@MailboxAuthMode", DbType.Int32, lstAuth.Items(lstAuth.SelectedIndex).Value)
        myData.AddInParameter(cmdUpdate, "@MailProtocol", DbType.Int32, lstProtocol.Items(lstProtocol.SelectedIndex).Value)
        ' Must match the condition that appended ", MailboxPassword = @MailboxPassword" above.
        If Me.hdnPasswordChange.Value = "1" Then
          myData.AddInParameter(cmdUpdate, "@MailboxPassword", DbType.String, strPassword)
        End If
        ' The key is taken from DataKeys, not from a cell, so it does not depend on column layout.
        myData.AddInParameter(cmdUpdate, "@MailboxID", DbType.Int32, gvMailboxes.DataKeys(objArgs.RowIndex).Item("MailboxID"))

        myData.ExecuteNonQuery(cmdUpdate)

        myData = Nothing

      Catch objException As Exception
        ' The error is not rethrown. The grid still leaves edit mode and rebinds below, so the
        ' edited values are lost.
        Me.hdnAlertMsg.Value = "An error occurred while saving data.<br /><br />" & _
        "Source: " & objException.Source & "<br />" & _
               "Message: " & objException.Message & "<br />" & _
               "Stack Trace: " & objException.StackTrace
      End Try

    Else
      ' Reached when the server or profile is empty or either list is at index 0. For the protocol
      ' list, index 0 is the "{ Select Below }" entry with value 0.
      Me.hdnAlertMsg.Value = "The following fields must be completed before data can be saved.<br /><br />" & _
      "    Queue<br />" & _
      "    Mail Protocol<br />" & _
      "    Mail Server<br />" & _
      "    Mailbox Profile<br />"
    End If


    ' This runs whether or not the save succeeded, so the row always leaves edit mode. Resetting
    ' hdnPasswordChange stops the next update from rewriting the password.
    gvMailboxes.EditIndex = -1

    Me.hdnPasswordChange.Value = "0"

    Call BindGridView()

  End Sub


  Protected Sub DoRowBinding(ByVal objSource As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvMailboxes.RowDataBound

    '****************************************************************************************************
    '** WHENEVER EACH DATA ROW IS DATABOUND, SET ITS ATTRIBUTES AND FILL ITS LISTS
    '** THE FOOTER ROW GETS THE ADD NEW LINK
    '****************************************************************************************************

    Dim dsData As DataSet
    Dim myData As SqlDatabase

    If objArgs.Row.RowType = DataControlRowType.DataRow Then

      Dim drpQueue As DropDownList = CType(objArgs.Row.FindControl("lstQueue"), DropDownList)
      Dim lstMailProtocol As System.Web.UI.HtmlControls.HtmlSelect = CType(objArgs.Row.FindControl("lstMailProtocol"), System.Web.UI.HtmlControls.HtmlSelect)
      Dim lstMailboxAuthMode As System.Web.UI.HtmlControls.HtmlSelect = CType(objArgs.Row.FindControl("lstMailboxAuthMode"), System.Web.UI.HtmlControls.HtmlSelect)
      Dim txtMailboxPassword As TextBox = CType(objArgs.Row.FindControl("txtMailboxPassword"), TextBox)

      'Add an attribute to the Setting image
      Dim imgSetting As System.Web.UI.WebControls.Image = CType(objArgs.Row.FindControl("imgSetting"), System.Web.UI.WebControls.Image)
      ' DataItem(0) is MailboxID, the first column of the grid query. The query must keep it
      ' first.
      imgSetting.Attributes.Add("onclick", "cmdOpenEmailConfig(" & objArgs.Row.DataItem(0) & ");")

      'Set the cursor to default
      objArgs.Row.Attributes("style") = "cursor:default;"

      objArgs.Row.Attributes("onclick") = "CmdRecordClick(this);"

      ' Only rows that contain both lists are filled. The password box and hidden fields below are
      ' used without checks, so they must exist wherever these lists do.
      If Not IsNothing(drpQueue) And Not IsNothing(lstMailProtocol) Then

        ' The list query never reads the stored password, so this placeholder only fills the box.
        ' It is saved only if the client also sets hdnPasswordChange to "1".
        txtMailboxPassword.Text = "dummypassword"

        lstMailProtocol.Attributes.Add("onchange", "onMailProtocolChange(this, '" & lstMailboxAuthMode.ClientID & "');")

        'Retrieve hidden fields for dataGrid update
        Dim hdnQueueID As System.Web.UI.HtmlControls.HtmlInputHidden = CType(objArgs.Row.FindControl("hdnQueueID"), System.Web.UI.HtmlControls.HtmlInputHidden)
        Dim hdnMailProtocol As System.Web.UI.HtmlControls.HtmlInputHidden = CType(objArgs.Row.FindControl("hdnMailProtocol"), System.Web.UI.HtmlControls.HtmlInputHidden)
        Dim hdnMailboxAuthMode As System.Web.UI.HtmlControls.HtmlInputHidden = CType(objArgs.Row.FindControl("hdnMailboxAuthMode"), System.Web.UI.HtmlControls.HtmlInputHidden)


        Dim strQuery As String = String.Empty

        'Create The SQL Statement
        strQuery = "SELECT QueueID, QueueName " & _
        "FROM tbl_Queues WHERE QueueStatus = 1 ORDER BY QueueName"

        'Instatiate the Selection Switches
        myData = New SqlDatabase(strConnect)
        dsData = New DataSet()

        'Execute The Query
        dsData = myData.ExecuteDataSet(CommandType.Text, strQuery)

        'Populate The List With The Data From The Database Query Above
        drpQueue.DataTextField = "QueueName"
        drpQueue.DataValueField = "QueueID"
        drpQueue.DataSource = dsData.Tables(0).DefaultView
        drpQueue.DataBind()

        dsData.Dispose()

        ' hdnQueueID carries the row's stored queue. The list holds only queues with QueueStatus =
        ' 1, ordered by name.
        If IsNumeric(hdnQueueID.Value) = True Then
          drpQueue.SelectedValue = hdnQueueID.Value
        Else
          drpQueue.SelectedValue = CStr(0)
        End If

        strQuery = "SELECT 0 As MailProtocolID, '{ Select Below }' As MailProtocol " & _
        " UNION SELECT 1 As MailProtocolID, 'POP3' As MailProtocol " & _
        " UNION SELECT 2 As MailProtocolID, 'IMAP' As MailProtocol " & _
        " UNION SELECT 3 As MailProtocolID, 'EWS' As MailProtocol "


        'Instatiate the Selection Switches
        dsData = New DataSet()

        'Execute The Query
        dsData = myData.ExecuteDataSet(CommandType.Text, strQuery)

        'Populate The List With The Data From The Database Query Above
        lstMailProtocol.DataTextField = "MailProtocol"
        lstMailProtocol.DataValueField = "MailProtocolID"
        lstMailProtocol.DataSource = dsData.Tables(0).DefaultView
        lstMailProtocol.DataBind()

        dsData.Dispose()

        ' The protocol falls back to 0, "{ Select Below }", which offers only auth mode 'None'
        ' below.
        If IsNumeric(hdnMailProtocol.Value) = True Then
          lstMailProtocol.Value = hdnMailProtocol.Value
        Else
          lstMailProtocol.Value = CStr(0)
        End If

        ' Auth mode values depend on the protocol. 2 is Plain for POP3 but AuthLogin for IMAP and
        ' EWS, and 4 is AuthLogin for POP3 but CramMD5 for IMAP. MailboxAuthMode must always be
        ' read together with MailProtocol.
        Select Case CInt(lstMailProtocol.Value)
          Case 1  'POP3
            strQuery = "SELECT 0 As MailboxAuthModeID, 'None' As MailboxAuthMode " & _
              " UNION SELECT 1 As MailboxAuthModeID, 'APOP (POP3)' As MailboxAuthMode " & _
              " UNION SELECT 2 As MailboxAuthModeID, 'Plain (POP3)' As MailboxAuthMode " & _
              " UNION SELECT 3 As MailboxAuthModeID, 'Degrade (POP3)' As MailboxAuthMode " & _
              " UNION SELECT 4 As MailboxAuthModeID, 'AuthLogin (POP3)' As MailboxAuthMode " & _
              " UNION SELECT 8 As MailboxAuthModeID, 'CramMD5 (POP3)' As MailboxAuthMode "
          Case 2  'IMAP
            strQuery = "SELECT 0 As MailboxAuthModeID, 'None' As MailboxAuthMode " & _
              " UNION SELECT 2 As MailboxAuthModeID, 'AuthLogin (IMAP)' As MailboxAuthMode " & _
              " UNION SELECT 4 As MailboxAuthModeID, 'CramMD5 (IMAP)' As MailboxAuthMode "
          Case 3  'EWS
            ' EWS offers only mode 2, so there is no 'None' entry for it.
            strQuery = "SELECT 2 As MailboxAuthModeID, 'AuthLogin (EWS)' As MailboxAuthMode "
          Case Else
            strQuery = "SELECT 0 As MailboxAuthModeID, 'None' As MailboxAuthMode "
        End Select

        'Instatiate the Selection Switches
        dsData = New DataSet()

        'Execute The Query
        dsData = myData.ExecuteDataSet(CommandType.Text, strQuery)

        'Populate The List With The Data From The Database Query Above
        lstMailboxAuthMode.DataTextField = "MailboxAuthMode"
        lstMailboxAuthMode.DataValueField = "MailboxAuthModeID"
        lstMailboxAuthMode.DataSource = dsData.Tables(0).DefaultView
        lstMailboxAuthMode.DataBind()

        dsData.Dispose()

        If IsNumeric(hdnMailboxAuthMode.Value) = True Then
          Dim intMailboxAuthMode As Integer = CInt(hdnMailboxAuthMode.Value)
          lstMailboxAuthMode.Value = hdnMailboxAuthMode.Value
        Else
          lstMailboxAuthMode.Value = CStr(0)
        End If

      End If
    ElseIf objArgs.Row.RowType = DataControlRowType.Footer Then

      'Populate the add new link 
      objArgs.Row.Cells(0).HorizontalAlign = HorizontalAlign.Left
      ' The footer link is the only add entry point on the page.
      objArgs.Row.Cells(0).Text = "<a href=""javascript:cmdAddNew();"">Add New</a>"
    End If

  End Sub

End Class
