Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Partial Class SecurityGroups
    Inherits System.Web.UI.Page

    '***************************************************************************************
    '*                       PRIVATE VARIABLES FOR THIS OBJECT
    '***************************************************************************************
    Dim oGlobalSettings As New GlobalSettings
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String
    Public strUpdateField As String
    Dim objSecurityCheck As New SecurityCheck

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Only RunCheck is required here. On first load a missing updateField also sends the user to
    ''' the denied page.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        objSecurityCheck.ConnectionString = strConnect
        If objSecurityCheck.RunCheck = False Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        End If

        If Not Page.IsPostBack Then
            If Request.QueryString("updateField") <> "" Then
                strUpdateField = Request.QueryString("updateField")
                hdnParentTypeID.Value = Request.QueryString("ParentTypeID")
                ' The hidden fields must be filled before the two list procedures run, since both
                ' read hdnParentID and hdnParentTypeID.
                hdnParentID.Value = Request.QueryString("ParentID")
                Call AvailableSecurityProfiles()
                Call CurrentSecurityProfiles()
            Else
                objSecurityCheck = Nothing
                Response.Redirect("crm_denied.aspx")
            End If
        End If
        objSecurityCheck = Nothing
        ' strUpdateField is set only on first load, so on a postback it is Nothing when the page
        ' binding expressions are evaluated.
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Uses NOT IN over the same source as CurrentSecurityProfiles uses IN, so each profile lands
    ''' in exactly one of the two lists.
    ''' </summary>
    Sub AvailableSecurityProfiles()
        '************************************************************************************************
        '* This procedure displays the available list of security profiles and selects the correct
        '* ones based on what was sent from the calling page.
        '* NOTE: The ownerlist must be sent in this format: 1, 2, 3, 4; i.e. just the ProfileIDs
        '***********************************************************************************************
        lstAvailableProfiles.Items.Clear()
        ' strSQL is a page field shared with CurrentSecurityProfiles. Clearing it stops one
        ' procedure from running the other's query.
        strSQL = ""

        If Request.QueryString("OwnerList") <> "" Then
            'Display all security profiles that aren't on the ownerlist
            strSQL = "SELECT tbl_VCRMSecurityProfiles.ProfileName, tbl_VCRMSecurityProfiles.SecProfileID " & _
                     "FROM tbl_VCRMSecurityProfiles " & _
                     "WHERE tbl_VCRMSecurityProfiles.SecProfileID NOT IN (" & SafeIDList(Request.QueryString("OwnerList")) & ") " & _
                     "ORDER BY ProfileName"
        Else
            'Logic should not go here as there should always be an ownerlist
            'Display all security profiles that aren't assigned to the record
            If hdnParentID.Value <> "" Then
                ' CInt throws if hdnParentTypeID is empty or not a number. ParentID goes in as the
                ' @ParentID string parameter.
                strSQL = "SELECT tbl_VCRMSecurityProfiles.ProfileName, tbl_VCRMSecurityProfiles.SecProfileID " & _
                         "FROM tbl_VCRMSecurityProfiles " & _
                         "WHERE tbl_VCRMSecurityProfiles.SecProfileID NOT IN " & _
                         "(SELECT SecProfileID FROM tbl_VCRMRecordSecurity WHERE ParentTypeID = " & CInt(hdnParentTypeID.Value) & " AND ParentID = @ParentID) ORDER BY ProfileName"
            Else
                'Display all security profiles
                strSQL = "SELECT tbl_VCRMSecurityProfiles.ProfileName, tbl_VCRMSecurityProfiles.SecProfileID " & _
                         "FROM tbl_VCRMSecurityProfiles " & _
                         " ORDER BY ProfileName"
            End If
        End If

        Dim strProfileName As String = ""
        Dim db As Database = New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        ' @ParentID is added to every query, but only the record-based queries refer to it.
        db.AddInParameter(cmd, "@ParentID", DbType.String, hdnParentID.Value)
        Dim dr As SqlDataReader = db.ExecuteReader(cmd)
        While dr.Read()
            strProfileName = CStr(dr("ProfileName"))
            lstAvailableProfiles.Items.Add(New ListItem(strProfileName, CStr(dr("SecProfileID"))))
        End While
        dr.Close()
        dr = Nothing
    End Sub

    Public Sub CurrentSecurityProfiles()
        '************************************************************************************************
        '* This procedure displays the current list of security profiles based on the owners list; it also
        '* selects the first one in the list so that it's highlighted when loaded
        '* NOTE: The ownerlist must be sent in this format: 1, 2, 3, 4; i.e. just the ProfileIDs
        '***********************************************************************************************
        lstCurrentProfiles.Items.Clear()
        strSQL = ""

        If Request.QueryString("OwnerList") <> "" Then
            'Get names of the profiles to display
            strSQL = "SELECT tbl_VCRMSecurityProfiles.ProfileName, tbl_VCRMSecurityProfiles.SecProfileID " & _
                     "FROM tbl_VCRMSecurityProfiles " & _
                     "WHERE tbl_VCRMSecurityProfiles.SecProfileID IN (" & SafeIDList(Request.QueryString("OwnerList")) & ") " & _
                     "ORDER BY ProfileName"
        Else
            'Display all security profiles that are assigned to the record
            If hdnParentID.Value <> "" Then
                strSQL = "SELECT tbl_VCRMSecurityProfiles.ProfileName, tbl_VCRMSecurityProfiles.SecProfileID " & _
                         "FROM tbl_VCRMSecurityProfiles " & _
                         "WHERE tbl_VCRMSecurityProfiles.SecProfileID IN " & _
                         "(SELECT SecProfileID FROM tbl_VCRMRecordSecurity WHERE ParentTypeID = " & CInt(hdnParentTypeID.Value) & " AND ParentID = @ParentID) ORDER BY ProfileName"
            End If
        End If

        ' With no OwnerList and no ParentID there is no query, and the current list stays empty.
        If strSQL <> "" Then
            Dim strProfileName As String = ""
            Dim db As Database = New SqlDatabase(strConnect)
            Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmd, "@ParentID", DbType.String, hdnParentID.Value)
            Dim dr As SqlDataReader = db.ExecuteReader(cmd)
            Dim i As Integer = 0    'Counter used to identify first item
            While dr.Read()
                strProfileName = CStr(dr("ProfileName"))
                lstCurrentProfiles.Items.Add(New ListItem(strProfileName, CStr(dr("SecProfileID"))))
                ' Rows come ordered by ProfileName, so hdnFirstItem receives the alphabetically
                ' first name. If no rows are returned, hdnFirstItem keeps its previous value.
                If i = 0 Then
                    'Identify and select first item
                    hdnFirstItem.Value = strProfileName
                End If
                i += 1
            End While
            dr.Close()
            dr = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the owner list from parsed integers only. For example, "1, x, 3" becomes "1, 3" and
    ''' " 007" becomes "7".
    ''' </summary>
    Private Function SafeIDList(ByVal strList As String) As String
        'Keeps only the numeric ProfileIDs of the list
        Dim lstIDs As New List(Of String)
        Dim intID As Integer
        For Each strItem As String In strList.Split(","c)
            If Integer.TryParse(strItem.Trim(), intID) Then
                lstIDs.Add(intID.ToString())
            End If
        Next
        If lstIDs.Count = 0 Then
            ' "NULL" keeps the IN clause valid when no ID survives. Both IN (NULL) and NOT IN
            ' (NULL) match no rows, so an unusable OwnerList empties both lists.
            Return "NULL"
        End If
        Return String.Join(", ", lstIDs)
    End Function

End Class
