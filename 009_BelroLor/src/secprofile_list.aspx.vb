''' <summary>
''' Builds the HTML table rows of a security profile list on the first request.
''' Set_SecurityProfilesTable reads every profile ordered by name and appends one row per profile to
''' the public strClientBlock1 for the page markup. Each row passes the profile's SecProfileID to
''' cmdHighlight in its onclick handler.
''' </summary>
Public Class secprofile_list
    Inherits System.Web.UI.Page

    Dim strSQL As String = String.Empty
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    ''' <summary>
    ''' Cleared to an empty string before the read loop, so a table with no profiles yields an empty
    ''' string.
    ''' </summary>
    Public strClientBlock1 As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        If Not Page.IsPostBack Then

            ' Rows are built only on the first request; on a postback strClientBlock1 is never
            ' assigned.
            Set_SecurityProfilesTable()

        End If

    End Sub

    Function Set_SecurityProfilesTable() As Boolean
        Dim intNameCount As Integer = 0
        Dim strName As String = String.Empty
        Dim strBlock As String = String.Empty
        Dim objDR As SqlClient.SqlDataReader
        Dim sqlDatabase As New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)

        strSQL = "Select SecProfileID, ProfileName From tbl_SecurityProfiles Order By ProfileName"
        objDR = sqlDatabase.ExecuteReader(CommandType.Text, strSQL)

        strClientBlock1 = String.Empty
        intNameCount = 0
        Do While objDR.Read()
            intNameCount = intNameCount + 1
            If Not IsDBNull(objDR("ProfileName")) Then
                ' Names are HTML-encoded, so markup in a profile name shows as text: "A&B" is
                ' written as "A&amp;B". A null name gives an empty cell.
                strName = Server.HtmlEncode(CStr(objDR("ProfileName")))
            Else
                strName = ""
            End If

            ' For SecProfileID 5 the row opens with onclick="cmdHighlight(this, '5');". The ID
            ' comes straight from the reader, while the visible text is the encoded strName.
            strBlock = "<tr class=""datagridRow"" onclick=""cmdHighlight(this, '" & CStr(objDR("SecProfileID")) & "');"">" & vbCrLf & "<td width=""20"" valign=""middle"" align=""left"">" & vbCrLf & "<img src=""images/people1.png"" alt=""Security Profile"" width=""16"" height=""16"">" & vbCrLf & "</td>" & vbCrLf & "<td width=""100%"" valign=""middle"" align=""left"">" & vbCrLf & strName & vbCrLf & "</td>" & vbCrLf & "</tr>"
            strClientBlock1 += strBlock
        Loop

        objDR.Close()
        objDR = Nothing

        Return True

    End Function


End Class
