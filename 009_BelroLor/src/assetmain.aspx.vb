Imports System.Configuration.ConfigurationManager
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class assetmain
    Inherits System.Web.UI.Page
    ' strSQL variable contains the Transact-SQL
    Dim strSQL As String
    ' strConnect is a variable that holds the database connection string
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim oSecurityCheck As New SecurityCheck
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings       'GET GLOBAL SETTINGS (WEB.CONFIG)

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
        ' checking security
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString

        If Not oSecurityCheck.RunCheck Then
            ' user security checking failed...
            Response.Redirect("../../denied.aspx")
        End If

        ' PERFORM LICENSE CHECKING
        Dim ValidLicense As Boolean = False
        'License Check......................................
        Dim oLicense As New AlreRen.belroLor.Library.ApplicationLicense
        oLicense.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        If oLicense.CheckLicenseKey("") Then
            ValidLicense = oLicense.CheckModule(5)
        End If
        oLicense = Nothing
        If ValidLicense = False Then
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=5")
        End If
        ' END LICENSE CHECK
        Dim intLinkMode As Integer

        If Not Page.IsPostBack Then
            btnApply.Visible = False
            If IsNumeric(Request.QueryString("dmode")) Then
                intLinkMode = CInt(Request.QueryString("dmode"))
                If oSecurityCheck.IsAdministrator Or oSecurityCheck.UserDetails.CanManageAssets Then
                    If intLinkMode = 2 Then intLinkMode = 0 'Allow for admin and asset managers to Add (for selection in the issues page)
                End If

                Select Case intLinkMode
                    Case 1
                        'SELECT MODE
                        cellButtons.Visible = False
                        cellIFRAME.ColSpan = 2
                        btnApply.Visible = True
                    Case 2
                        'READONLY MODE
                        cellButtons.Visible = False
                        cellIFRAME.ColSpan = 2
                        btnApply.Visible = False
                End Select
            End If
        End If
        Page.DataBind()

        Set_AssetStatus(0)
    End Sub


    Public Sub Set_AssetStatus(ByVal intListValue As Integer)
        ' initialize db variable
        Dim db As New SqlDatabase(strConnect)
        ' create a dataset object to hold the records
        Dim objDS As New DataSet
        Dim intIndex As Integer

        strSQL = "SELECT AssetStatusID, AssetStatus From tbl_AssetStatus ORDER BY AssetStatus"
        ' create the command object and connection
        objDS = db.ExecuteDataSet(CommandType.Text, strSQL)


        ' prepare the DropDown List Objects
        lstAssetStatus.DataSource = objDS.Tables(0).DefaultView
        lstAssetStatus.DataValueField = "AssetStatusID"
        lstAssetStatus.DataTextField = "AssetStatus"
        lstAssetStatus.DataBind()

        'Not applicable entry
        lstAssetStatus.Items.Insert(0, New ListItem("{ Not Applicable }", "0"))

        If Not intListValue = 0 Then
            intIndex = lstAssetStatus.Items.IndexOf(lstAssetStatus.Items.FindByValue(intListValue.ToString))
            ' check if the ID was found - if not, skip the selection
            If intIndex <> -1 Then
                lstAssetStatus.SelectedIndex = intIndex
            End If
        End If

        ' destroy the DataSet object
        objDS.Dispose()
        objDS = Nothing
    End Sub
End Class
