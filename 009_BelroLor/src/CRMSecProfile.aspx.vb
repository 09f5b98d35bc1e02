' Lets a user pick a CRM security profile and edit its name and description. Set_SecurityProfiles
' loads the profiles into lstSecProfiles and, in step with that list, into a JavaScript array of
' descriptions exposed through strJS1. Only administrators get an enabled Update button. Saving
' either inserts a new profile with every permission flag at 0 or renames the selected one, then
' redirects to a close page.
Imports System.Data
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.VisualBasic

Public Class CRMSecProfile
    Inherits System.Web.UI.Page

    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strSQL As String
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim objSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' JavaScript source that declares spDesc, indexed to match lstSecProfiles positions.
    ''' </summary>
    Public strJS1 As String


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

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Profiles load before the security check. btnUpdate starts disabled and is enabled only
        ' when the check passes and the user is an administrator.
        If Not IsPostBack Then
            Set_SecurityProfiles()
            btnUpdate.Enabled = False
            objSecurityCheck.ConnectionString = strConnect

            If objSecurityCheck.RunCheck Then
                If objSecurityCheck.IsAdministrator Then
                    btnUpdate.Enabled = True
                End If
            Else
                objSecurityCheck = Nothing
                Response.Redirect("crm_denied.aspx?errorid=1001")
            End If
        End If

        objSecurityCheck = Nothing
    End Sub

    Sub Update_Click(ByVal objSender As Object, ByVal objArgs As System.EventArgs)
        Dim strQry As String
        ' The value 0 comes from the "New Profile" entry that Set_SecurityProfiles inserts at the
        ' top of the list.
        Dim intSecProfileID As Integer = lstSecProfiles.SelectedItem.Value
        Dim strFields As String
        Dim strValues As String

        ' A new profile starts with every Can* permission at 0. An existing one has only its name
        ' and description changed.
        If intSecProfileID = 0 Then
            strFields = "(ProfileName, ProfileDesc, CanEditRecords, CanEditPrivate, CanViewPrivate, CanEditNotes, CanEditContracts, CanViewContracts, CanManageDocuments)"
            strValues = "(@ProfileName, @ProfileDesc, 0, 0, 0, 0, 0, 0, 0)"
            strQry = "INSERT INTO tbl_VCRMSecurityProfiles " & strFields & " VALUES " & strValues
        Else
            strQry = "UPDATE tbl_VCRMSecurityProfiles Set ProfileName = @ProfileName, ProfileDesc = @ProfileDesc WHERE SecProfileID = " & intSecProfileID
        End If
        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objCommand As System.Data.Common.DbCommand = objDatabase.GetSqlStringCommand(strQry)
        ' The name and description go in as parameters. The profile ID is an Integer, so it is
        ' concatenated into the text.
        objDatabase.AddInParameter(objCommand, "@ProfileName", DbType.String, txtProfileName.Text)
        objDatabase.AddInParameter(objCommand, "@ProfileDesc", DbType.String, txtProfileDesc.Text)
        objDatabase.ExecuteNonQuery(objCommand)
        Response.Redirect("../../close.htm")
    End Sub

    Sub Set_SecurityProfiles()
        strSQL = "Select SecProfileID, ProfileName, ProfileDesc From tbl_VCRMSecurityProfiles Order By SecProfileID"
        Dim objDatabase As New SqlDatabase(strConnect)
        Dim objReader As SqlClient.SqlDataReader = objDatabase.ExecuteReader(Data.CommandType.Text, strSQL)
        Dim intCounter As Integer
        Dim strTemp As String

        ' Entries start at 1, not 0. After "New Profile" is inserted at list index 0, the third
        ' profile read sits at list index 3 and in spDesc[3].
        strJS1 = "var spDesc = new Array()" & vbCrLf

        intCounter = 0

        While objReader.Read
            intCounter = intCounter + 1
            lstSecProfiles.Items.Add(New ListItem(objReader("ProfileName"), objReader("SecProfileID")))
            If Not IsDBNull(objReader("ProfileDesc")) Then
                strTemp = objReader("ProfileDesc")
                ' Backslashes are escaped first so the escapes added later are not doubled. CRLF
                ' pairs are removed, while a lone CR or LF becomes \r or \n. U+2028 and U+2029,
                ' which end lines in JavaScript, are escaped. "<" becomes \x3C so a description
                ' holding "</script>" cannot end an enclosing script block.
                strTemp = Replace(strTemp, "\", "\\")
                strTemp = Replace(strTemp, "'", "\'")
                strTemp = Replace(strTemp, vbCrLf, "")
                strTemp = Replace(strTemp, vbCr, "\r")
                strTemp = Replace(strTemp, vbLf, "\n")
                strTemp = Replace(strTemp, ChrW(&H2028), "\u2028")
                strTemp = Replace(strTemp, ChrW(&H2029), "\u2029")
                strTemp = Replace(strTemp, "<", "\x3C")
            Else
                strTemp = ""
            End If
            strJS1 = strJS1 & "spDesc[" & intCounter & "] = '" & strTemp & "';" & vbCrLf

        End While

        objReader.Close()
        ' The "New Profile" entry is inserted after binding, so it sits at index 0 and the
        ' profiles stay aligned with spDesc.
        lstSecProfiles.DataBind()
        lstSecProfiles.Items.Insert(0, New ListItem("New Profile", "0"))

    End Sub

End Class
