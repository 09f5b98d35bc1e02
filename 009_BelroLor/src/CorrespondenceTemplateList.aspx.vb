' Lists correspondence templates in dgTemplates, filtered by the first letter of the name, once
' SecurityCheck has approved the caller; denied callers are sent to crm_denied.aspx. On the first
' request, del=1 with a numeric templateid deletes that template, for administrators only. The
' delete runs before the list is queried, so the grid no longer shows that template. CheckTemplate
' runs for each bound grid row and makes the row clickable, passing the id and name to the client
' function cmdSelect. It also shows an attachment icon and formats the update date.
#Region " Imports "

Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

#End Region

Public Class CorrespondenceTemplateList
    Inherits System.Web.UI.Page

    Protected WithEvents dgTemplates As DataGrid

    Private oVCRMGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Private strSQL As String
    ''' <summary>
    ''' Field initializers run in declaration order, so oVCRMGlobalSettings must stay above this
    ''' line for ConnectionString to be read from a constructed object.
    ''' </summary>
    Private strConnect As String = oVCRMGlobalSettings.ConnectionString
    Private intRegion As Integer = 0
    Private objSecurityCheck As New SecurityCheck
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

#Region " Page Routines "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' RunCheck needs the connection string, so it is set first; IsAdministrator is read later
        ' from the same object.
        objSecurityCheck.ConnectionString = strConnect

        Dim blnReturn As Boolean = objSecurityCheck.RunCheck
        If blnReturn = False Then
            objSecurityCheck = Nothing
            ' Response.Redirect with only a URL ends the response, so the rest of Page_Load does
            ' not run for a denied caller.
            Response.Redirect("crm_denied.aspx?errorid=1001")
        End If

        If Me.Page.IsPostBack = False Then
            If IsNumeric(Request.QueryString("del")) = True Then
                If CInt(Request.QueryString("del")) = 1 Then
                    If IsNumeric(Request.QueryString("templateid")) = True Then
                        If objSecurityCheck.IsAdministrator = True Then
                            Delete_SystemTemplate(CInt(Request.QueryString("templateid")))
                        End If
                    End If
                End If
            End If


            Set_SystemTemplates()
        End If

        objSecurityCheck = Nothing

    End Sub

    ''' <summary>
    ''' The id arrives as an Integer, so the statement only ever holds a number. The result is True
    ''' whether or not a row matched.
    ''' </summary>
    Function Delete_SystemTemplate(ByVal intTemplateID As Integer) As Boolean

        Dim strSQL As String
        Dim db As Database

        db = New SqlDatabase(strConnect)

        strSQL = "DELETE FROM tbl_VCRMCorrespondenceTemplates WHERE TemplateID = " & intTemplateID.ToString
        db.ExecuteNonQuery(CommandType.Text, strSQL)

        Return True

    End Function

    Function Set_SystemTemplates() As Boolean

        Dim db As Database

        Dim ds As New DataSet
        Dim intAlpha As Integer
        Dim strLetter As String

        ' alpha values 1 to 26 map to a letter through Chr(n + 64), so 3 gives Chr(67) = "C". A
        ' value of 27 means no filter. Any other number, a non-numeric value or no value falls
        ' back to 1, which gives "A".
        If IsNumeric(Request.QueryString("alpha")) = True Then
            intAlpha = CInt(Request.QueryString("alpha"))
            If intAlpha = 27 Then
                strLetter = ""
            Else
                If intAlpha < 1 Or intAlpha > 26 Then
                    intAlpha = 1
                End If
                strLetter = Chr(intAlpha + 64)
            End If
        Else
            intAlpha = 1
            strLetter = Chr(intAlpha + 64)
        End If

        db = New SqlDatabase(strConnect)

        ' NumAtts is a correlated count of attachment rows with TemplateTypeID 4 for each
        ' template; CheckTemplate reads it to decide whether to show the icon.
        strSQL = "SELECT " & _
            "(SELECT COUNT(SeqNum) FROM tbl_VCRMTemplateAttachments WHERE tbl_VCRMTemplateAttachments.TemplateTypeID = 4 AND tbl_VCRMTemplateAttachments.TemplateID = tbl_VCRMCorrespondenceTemplates.TemplateID) As NumAtts, tbl_VCRMCorrespondenceTemplates.TemplateID, tbl_VCRMCorrespondenceTemplates.TemplateName, tbl_VCRMCorrespondenceTemplates.LastUpdated" & _
            " FROM tbl_VCRMCorrespondenceTemplates"

        If strLetter <> "" Then
            ' This is a prefix match: the letter "C" becomes LIKE 'C%'.
            strSQL = strSQL & " WHERE TemplateName Like '" & strLetter & "%'"
        End If

        strSQL = strSQL & " ORDER BY TemplateName"

        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        dgTemplates.DataSource = ds.Tables(0).DefaultView
        dgTemplates.DataBind()

        ds.Dispose()
        ds = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Has the ItemDataBound handler signature. Header, footer and other rows carry no DataRowView,
    ''' so the item-type test skips them.
    ''' </summary>
    Sub CheckTemplate(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)

        Dim objDates As New CRMDateFormatTools

        If objArgs.Item.ItemType = ListItemType.Item Or _
            objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            'Retrieve the Datarow that corresponds to the
            'data row that's actually bound to its item.

            Dim drvRow As DataRowView = CType(objArgs.Item.DataItem, DataRowView)

            Dim lngTemplateID As Integer = 0
            Dim strTemplateName As String = ""
            Dim tmpDate As Date
            Dim strDateFormat As String
            Dim lblDate As Label
            Dim imgAtt As HtmlImage
            Dim intNumAtts As Integer

            If Not (IsDBNull(drvRow("TemplateID"))) Then lngTemplateID = drvRow("TemplateID")
            If Not (IsDBNull(drvRow("TemplateName"))) Then
                strTemplateName = drvRow("TemplateName")
                ' The name goes inside a single-quoted JavaScript string in the onclick attribute.
                ' Backslash is doubled first because the later replacements add backslashes that
                ' would otherwise be doubled too; O'Neil becomes O\x27Neil.
                strTemplateName = Replace(strTemplateName, "\", "\\")
                strTemplateName = Replace(strTemplateName, "'", "\x27")
                strTemplateName = Replace(strTemplateName, """", "\x22")
                strTemplateName = Replace(strTemplateName, "<", "\x3C")
                strTemplateName = Replace(strTemplateName, ">", "\x3E")
                strTemplateName = Replace(strTemplateName, "&", "\x26")
            End If

            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & lngTemplateID.ToString & "', '" & strTemplateName & "');"

            ' imgAtt and lastdate must exist in the item template, or setting a property on the
            ' Nothing result throws.
            imgAtt = CType(objArgs.Item.FindControl("imgAtt"), HtmlImage)
            imgAtt.Visible = False
            If Not (IsDBNull(drvRow("NumAtts"))) Then
                intNumAtts = drvRow("NumAtts")
                If intNumAtts > 0 Then imgAtt.Visible = True
            End If

            lblDate = objArgs.Item.FindControl("lastdate")
            ' With a null LastUpdated, the label keeps its template text.
            If Not (IsDBNull(drvRow("LastUpdated"))) Then
                tmpDate = drvRow("LastUpdated")
                strDateFormat = objDates.DisplayFormat(tmpDate)
                lblDate.Text = strDateFormat
            End If

        End If


    End Sub

#End Region
   
End Class
