' Backs a page that creates a security profile or edits the name and description of an existing
' one. On the first load, Set_SecurityProfiles fills the profile drop-down and builds a JavaScript
' array of descriptions in strJS1, and the update button is enabled only for administrators.
' Update_Click reads the selected list item. Value 0, the "New Profile" entry, leads to an INSERT;
' any other value leads to an UPDATE, and then the browser is sent to close.htm.
Imports AlreRen.belroLor.Library
Public Class secprofile
    Inherits System.Web.UI.Page

    Dim strSQL As String
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New GlobalSettings
    Public strJS1 As String

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        'Set the security check object to use the connection string for the web.config file.
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        ' Set_SecurityProfiles appends items without clearing the list, so running it again on a
        ' postback would list every profile twice. On a postback the items and the button's
        ' Enabled value come back from view state.
        If Not Page.IsPostBack Then

            Set_SecurityProfiles()

            btnUpdate.Enabled = False
            If oSecurityCheck.RunCheck Then
                If oSecurityCheck.IsAdministrator Then
                    btnUpdate.Enabled = True
                End If
            End If

        End If
    End Sub

    Public Sub Update_Click(ByVal objSender As System.Object, ByVal objArgs As System.EventArgs)
        Dim ColumnsList As String = String.Empty
        Dim ValuesList As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim intProfileID As Integer = 0

        ' 0 is the value of the "New Profile" item that Set_SecurityProfiles puts at index 0. Any
        ' other value is a SecProfileID read from tbl_SecurityProfiles.
        intProfileID = CInt(lstSecProfiles.SelectedItem.Value)
        If intProfileID = 0 Then
            ' Insert
            ColumnsList = "(ProfileName, ProfileDesc, ManageKnowledgeBase, ManageHotNews, ManageEvents, UnlockCalls)"
            ' A new profile starts with all four permission columns at 0; only its name and
            ' description come from the form.
            ValuesList = "(@ProfileName, @ProfileDesc, 0, 0, 0, 0)"
            strSQL = "INSERT INTO tbl_SecurityProfiles " & ColumnsList & " VALUES " & ValuesList
        Else
            ' Update
            strSQL = "UPDATE tbl_SecurityProfiles Set ProfileName = @ProfileName, ProfileDesc = @ProfileDesc WHERE SecProfileID = " & intProfileID
        End If

        ' Both statements use the same two parameters, so one command setup serves insert and
        ' update. The update leaves the permission columns as they are.
        Dim sqlDB As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim dbCommand As System.Data.Common.DbCommand = sqlDB.GetSqlStringCommand(strSQL)
        sqlDB.AddInParameter(dbCommand, "@ProfileName", DbType.String, txtProfileName.Text)
        sqlDB.AddInParameter(dbCommand, "@ProfileDesc", DbType.String, txtProfileDesc.Text)
        sqlDB.ExecuteNonQuery(dbCommand)

        Response.Redirect("close.htm")

    End Sub

    ''' <summary>
    ''' Reads every profile in SecProfileID order. Each profile becomes a list item, with its name
    ''' as the text and its ID as the value, and its description is appended to strJS1 as spDesc[n]
    ''' with n counted from 1. Because "New Profile" is inserted at index 0 afterwards, the first
    ''' row read sits at list position 1 and its description at spDesc[1].
    ''' </summary>
    Function Set_SecurityProfiles() As Boolean

        Dim intSPCount As Integer = 0
        Dim strProfileDesc As String = String.Empty
        Dim objDR As SqlClient.SqlDataReader
        Dim sqlDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        strSQL = "Select SecProfileID, ProfileName, ProfileDesc From tbl_SecurityProfiles Order By SecProfileID"
        objDR = sqlDatabase.ExecuteReader(CommandType.Text, strSQL)

        strJS1 = "var spDesc = new Array()" & vbCrLf

        intSPCount = 0
        Do While objDR.Read()
            intSPCount = intSPCount + 1
            lstSecProfiles.Items.Add(New ListItem(objDR("ProfileName"), objDR("SecProfileID")))
            If Not IsDBNull(objDR("ProfileDesc")) Then
                strProfileDesc = CStr(objDR("ProfileDesc"))
            Else
                strProfileDesc = ""
            End If

            ' Escape backslashes, then replace single quotes with slash quotes.
            strProfileDesc = Replace(strProfileDesc, "\", "\\")
            ' Backslashes are doubled before the quotes are escaped, so the backslashes added by
            ' this and later steps are not doubled again: O'Brien\x becomes O\'Brien\\x.
            strProfileDesc = Replace(strProfileDesc, "'", "\'")
            ' Replace Carriage Returns and line feeds.
            strProfileDesc = Replace(strProfileDesc, vbCrLf, "")
            ' Line breaks are removed rather than escaped, so "a", CRLF, "b" becomes "ab". CRLF
            ' pairs are removed first, then any lone CR or LF.
            strProfileDesc = Replace(strProfileDesc, vbCr, "")
            strProfileDesc = Replace(strProfileDesc, vbLf, "")
            strProfileDesc = Replace(strProfileDesc, ChrW(&H2028), "\u2028")
            strProfileDesc = Replace(strProfileDesc, ChrW(&H2029), "\u2029")
            ' Escape angle brackets so the text cannot close the script block.
            strProfileDesc = Replace(strProfileDesc, "<", "\x3C")
            strProfileDesc = Replace(strProfileDesc, ">", "\x3E")
            ' For the description Tom's "net" <b> in the first row, this appends spDesc[1] =
            ' 'Tom\'s "net" \x3Cb\x3E';. Double quotes need no escaping inside the single-quoted
            ' literal.
            strJS1 = strJS1 & "spDesc[" & intSPCount.ToString & "] = '" & strProfileDesc & "';" & vbCrLf
        Loop


        objDR.Close()
        objDR = Nothing

        lstSecProfiles.DataBind()
        ' Inserted after the loop so it sits ahead of every profile; its value "0" is what
        ' Update_Click treats as an insert.
        lstSecProfiles.Items.Insert(0, New ListItem("New Profile", "0"))

        Return True

    End Function

End Class
