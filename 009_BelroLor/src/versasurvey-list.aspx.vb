Option Strict Off
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library

Partial Public Class versasurvey_list
    Inherits System.Web.UI.Page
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

    Dim intRegion As Integer = 0
    Public oGlobalSettings As New AlreRen.belrolor.library.GlobalSettings() ' *** Get Global Settings

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim blnAllow As Boolean = False

        Dim oLicense As New AlreRen.belroLor.Library.ApplicationLicense ' *** Create instance
        oLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString ' *** Populate connection string

        '*** Check for a valid license
        If oLicense.CheckLicenseKey("") = True Then
            '*** Get the authorizations for VERSAtrak PRO 
            blnAllow = oLicense.CheckModule(AlreRen.belroLor.Library.ApplicationLicense.Product.VERSAtrak_PRO)
        End If
        oLicense = Nothing

        If blnAllow = False Then
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=10")
        End If

        ' This must be set before Set_Surveys binds the grid, because CheckSurvey reads it when
        ' formatting each row's date.
        intRegion = oGlobalSettings.Region
        '*** Determine if this is the first page load for this request
        If Page.IsPostBack = False Then
            Set_Surveys()
        End If
    End Sub

    ''' <summary>
    ''' Lists published surveys ordered by name, optionally filtered by the first letter given in
    ''' "alpha". It always returns True.
    ''' </summary>
    Function Set_Surveys() As Boolean
        Dim intAlpha As Integer = 0
        Dim strAlpha As String = ""
        Dim strSQL As String = ""
        Dim oSurveysData As Data.DataSet

        '*** Build the where clause
        Dim strDBconnectString As String = ""
        strDBconnectString = oGlobalSettings.VersaSurveyDSN

        '*** Accept incoming letter
        If IsNumeric(Request.QueryString.Item("alpha")) Then
            intAlpha = CInt(Request.QueryString.Item("alpha"))
            '*** Determine if it is the 27th link which is displayed for listing all surveys
            If intAlpha = 27 Then
                strAlpha = ""
            Else
                If intAlpha < 1 Or intAlpha > 26 Then
                    intAlpha = 1
                End If
                ' Offset 64 maps 1 to "A" (character code 65) and 26 to "Z" (90). So strAlpha is
                ' only ever empty or one uppercase letter.
                strAlpha = Chr(intAlpha + 64)
            End If
        Else
            intAlpha = 1
            strAlpha = Chr(intAlpha + 64)
        End If

        '*** Build the sql statement
        strSQL = "SELECT FormID, FormName, LastUpdated FROM tbl_VSCTForms WHERE Publish = 1"
        ' An empty letter drops the name filter, which lists every published survey.
        If strAlpha <> "" Then
            strSQL = strSQL & " AND FormName Like '" & strAlpha & "%'"
        End If
        strSQL = strSQL & " ORDER BY FormName"

        '*** Retrieve the data
        Dim oData As Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase
        oData = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strDBconnectString)

        oSurveysData = New Data.DataSet
        oSurveysData = oData.ExecuteDataSet(Data.CommandType.Text, strSQL)

        '*** Bind the data to the grid
        dgSurveys.DataSource = oSurveysData.Tables(0).DefaultView
        dgSurveys.DataBind()

        '*** Clean up
        oSurveysData.Dispose()
        oSurveysData = Nothing


        Return True
    End Function

    ''' <summary>
    ''' Header, footer and pager rows carry no data item, so only item and alternating rows are
    ''' touched.
    ''' </summary>
    Sub CheckSurvey(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.DataGridItemEventArgs)
        '*** Perform specific databind functions
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then

            Dim drwParts As System.Data.DataRowView
            Dim dtmLastUpdated As DateTime
            Dim strLastUpdated As String
            Dim intFormID As Integer = 0
            Dim strFileName As String = ""

            drwParts = CType(objArgs.Item.DataItem, System.Data.DataRowView)

            ' A null column leaves its default, so the click handler receives form ID 0 or an
            ' empty name.
            If IsDBNull(drwParts("FormID")) = False Then
                intFormID = CType(drwParts("FormID"), Int32)
            End If

            If IsDBNull(drwParts("FormName")) = False Then
                strFileName = CType(drwParts("FormName"), String)
                '*** Escape special characters for javascript to function properly
                strFileName = System.Web.HttpUtility.JavaScriptStringEncode(strFileName)
            End If

            ' The name sits inside a single-quoted JavaScript string, which is why its special
            ' characters were escaped above.
            objArgs.Item.Attributes("onclick") = "cmdSelect(this, '" & intFormID.ToString & "', '" & strFileName & "');"


            Dim lblLastDate As Label
            lblLastDate = CType(objArgs.Item.FindControl("lastdate"), Label)
            ' A null date leaves the label's text as it is in the markup.
            If IsDBNull(drwParts("LastUpdated")) = False Then
                dtmLastUpdated = CType(drwParts("LastUpdated"), Date)

                '*** Format the date based upon the region
                Select Case intRegion
                    Case -1
                        strLastUpdated = Format(dtmLastUpdated, "MM/dd/yyyy HH:mm:ss")
                    Case -2
                        strLastUpdated = Format(dtmLastUpdated, "dd/MM/yyyy HH:mm:ss")
                    Case 1 '*** USA
                        strLastUpdated = Format(dtmLastUpdated, "MM/dd/yyyy h:mm:ss tt")
                    Case 2 '*** EU
                        strLastUpdated = Format(dtmLastUpdated, "dd/MM/yyyy h:mm:ss tt")
                    Case Else
                        strLastUpdated = Format(dtmLastUpdated, "dd/MM/yyyy h:mm:ss tt")
                End Select
                lblLastDate.Text = strLastUpdated
            End If
        End If
    End Sub
End Class
