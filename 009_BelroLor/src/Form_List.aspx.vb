' Lists the forms in tbl_VFCTForms in a data grid, filtered by the first letter of the form name,
' and lets administrators delete a form through the query string. On each load the page reads the
' connection string and region from GlobalSettings and runs a security check. On the first request
' it may then delete a form, after which it binds the grid through Set_Forms. CheckForm formats
' each bound row, adding a client-side click call and a date text that depends on the region.
' strConnect and intRegion are set in Page_Load, and the other methods need them set first.
Imports System.Data
Imports AlreRen.belroLor.Library
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Public Class Form_List
    Inherits System.Web.UI.Page
    Private strSQL As String
    Private strConnect As String = ""
    ''' <summary>
    ''' The region code picks the date format in CheckForm; any value other than -1, -2, 1 or 2 uses
    ''' the day-first 12-hour format.
    ''' </summary>
    Private intRegion As Integer = 0
    Public oGlobalSettings As New GlobalSettings

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        strConnect = oGlobalSettings.FCTDSN
        intRegion = oGlobalSettings.Region

        Dim oSecurity As New SecurityCheck
        oSecurity.ConnectionString = strConnect
        ' The one-argument Response.Redirect ends the response, so a failed check stops the rest
        ' of the load.
        If oSecurity.RunCheck = False Then
            Response.Redirect("../../denied.aspx")
        End If

        ' Because this work runs only on the first request, a postback that carries the same query
        ' string does not delete again.
        If Not Page.IsPostBack Then
            ' The delete needs del=1, a numeric formid and an administrator. It runs before
            ' Set_Forms, so the list that follows already leaves out the deleted form.
            If IsNumeric(Request.QueryString("del")) = True Then
                If CInt(Request.QueryString("del")) = 1 Then
                    If IsNumeric(Request.QueryString("formid")) = True Then
                        If oSecurity.IsAdministrator = True Then
                            Delete_Form(CInt(Request.QueryString("formid")))

                        End If
                    End If
                End If
            End If
            Set_Forms()
        End If

    End Sub

    Public Function Delete_Form(ByVal intFormID As Integer) As Integer
        Dim strDeleteSQL As String

        Dim oDB As New SqlDatabase(strConnect)

        strDeleteSQL = "DELETE FROM tbl_VFCTForms WHERE FormID = " & intFormID.ToString
        ' Returns the number of rows removed, or 0 when no form matches; Page_Load ignores this
        ' value.
        Return oDB.ExecuteNonQuery(CommandType.Text, strDeleteSQL)

    End Function

    Public Function Set_Forms() As Boolean
        Dim intAlpha As Integer
        Dim strSelection As String

        ' alpha values 1 to 26 become the letters A to Z through Chr(alpha + 64), so 3 gives "C".
        ' The value 27 means no filter, and any other or missing value falls back to 1, which is
        ' "A".
        If IsNumeric(Request.QueryString("alpha")) = True Then
            intAlpha = CInt(Request.QueryString("alpha"))

            If intAlpha = 27 Then
                strSelection = ""
            Else
                If intAlpha < 1 Or intAlpha > 26 Then
                    intAlpha = 1
                End If

                strSelection = Chr(intAlpha + 64)
            End If
        Else
            intAlpha = 1
            strSelection = Chr(intAlpha + 64)
        End If

        strSQL = "SELECT FormID, FormName, LastUpdated FROM tbl_VFCTForms"

        If strSelection <> "" Then
            ' With "C" this gives Like 'C%', which matches names that start with C.
            strSQL = strSQL & " WHERE FormName Like '" & strSelection & "%'"
        End If

        strSQL = strSQL & " ORDER BY FormName"

        Dim oDB As New SqlDatabase(strConnect)
        Dim oDS As New DataSet
        oDS = oDB.ExecuteDataSet(CommandType.Text, strSQL)

        dgForms.DataSource = oDS.Tables(0).DefaultView
        dgForms.DataBind()
        oDS.Dispose()
        oDS = Nothing
        Return True
    End Function

    Public Sub CheckForm(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        ' Header, footer and separator items have no data row, so they are skipped.
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drvTmp As DataRowView = CType(objArgs.Item.DataItem, DataRowView)
            Dim dtTmp As DateTime
            Dim strDateTmp As String

            Dim intFormId As Integer = 0
            Dim strFormName As String = ""

            ' A null ID becomes 0 and a null name an empty string in the client call.
            If IsDBNull(drvTmp("FormID")) = False Then
                intFormId = CType(drvTmp("FormID"), Integer)
            End If

            If IsDBNull(drvTmp("FormName")) = False Then
                strFormName = CType(drvTmp("FormName"), String)
                ' Escapes quotes and backslashes so the name fits inside the single-quoted
                ' JavaScript argument below.
                strFormName = System.Web.HttpUtility.JavaScriptStringEncode(strFormName)
            End If

            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intFormId.ToString & "', '" & strFormName & "');"

            Dim lblTmp As Label = CType(objArgs.Item.FindControl("lastdate"), Label)

            If IsDBNull(drvTmp("LastUpdated")) = False Then
                dtTmp = CType(drvTmp("LastUpdated"), DateTime)

                ' Negative codes give 24-hour time and positive codes 12-hour time. For example,
                ' 31 Dec 2000 15:05:09 shows as "12/31/2000 3:05:09 PM" for region 1 and as
                ' "31/12/2000 15:05:09" for -2.
                Select Case intRegion
                    Case -1
                        'Date Format 12/31/2000
                        strDateTmp = Format(dtTmp, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        'Date Format 31/12/2000
                        strDateTmp = Format(dtTmp, "dd/MM/yyyy HH:mm:ss")
                    Case 1
                        'Date Format 12/31/2000
                        strDateTmp = Format(dtTmp, "MM/dd/yyyy h:mm:ss tt")
                    Case 2
                        'Date Format 31/12/2000
                        strDateTmp = Format(dtTmp, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strDateTmp = Format(dtTmp, "dd/MM/yyyy h:mm:ss tt")
                End Select

                ' When LastUpdated is null, the label keeps its markup text.
                lblTmp.Text = strDateTmp

            End If

        End If

    End Sub

End Class
