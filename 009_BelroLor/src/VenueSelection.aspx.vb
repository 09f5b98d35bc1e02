Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' Pop-up that lists managed venues not marked for deletion, for choosing one to return to the
''' calling page.
''' </summary>
Public Class VenueSelection
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnSortBy As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMaxPages As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selVenues As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btnOK As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnClear As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnCancel As System.Web.UI.HtmlControls.HtmlInputButton

    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings()
    Dim intRegion As Integer = oGlobalSettings.Region
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String

    ' These are used by the popup application (though trying to generalize) to 
    ' make it work. They are for all purposes almost obsolete
    Public intSelectMode As Integer = 0         ' This tells the application whether it's
    ' bringin up one record or for searches, many records
    Public strUpdateField As String         ' This is the field to update on the parent form
    Public strHiddenField As String         ' This is the field to update on the parent form


    Dim objUserDetails As New AlreRen.belroLor.Library.UserDetails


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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Redirect if version is too low
        If Not AppConfiguration.EnableCRMEvents Then
            Response.Redirect("crm_denied.aspx?errorid=1003")
        End If

        ' Get the user's credentials from the token passed in
        Dim objSecurityCheck As New SecurityCheck
        objSecurityCheck.ConnectionString = strConnect
        ' Any user who passes RunCheck is accepted here. There is no administrator test as there
        ' is in the venue list.
        If Not objSecurityCheck.RunCheck Then
            Response.Redirect("crm_denied.aspx?ErrorID=1001")
        Else
            objUserDetails = objSecurityCheck.UserDetails
        End If
        objSecurityCheck = Nothing

        If Not Page.IsPostBack Then

            ' Grab the Update field based on what page called this and update the 
            ' public variable strUpdateField
            If Request.QueryString.Item("updateField") <> "" Then
                strUpdateField = Request.QueryString.Item("updateField")

                ' Bind the drop down box for Managed Venues
                Display_Managed_Venues()
            Else
                Response.Redirect("crm_denied.aspx") ' If the case where the person loads from outside source
            End If

            ' Grab the information for any hidden fields that need to be updated 
            If Request.QueryString.Item("hiddenField") <> "" Then       ' Set if updating venue to a hidden field
                strHiddenField = Request.QueryString.Item("hiddenField")    ' Hidden to OB Information
            End If

            ' Runs only on first load and after the list is bound. A failed check still redirects
            ' before the page renders.
            CheckSecurityProfile()


        End If

        ' strUpdateField and strHiddenField are set only on first load. On postbacks they stay at
        ' their defaults when binding.
        Page.DataBind()
    End Sub


    Public Sub Display_Managed_Venues()

        selVenues.Items.Clear()

        ' The inner join drops venues with no address row. A venue with several addresses appears
        ' once per address. A ToBeDeleted value of NULL is also excluded.
        strSQL = "Select AddressID, VenueID, VenueName1 " & _
                 "From tbl_VCRMVenue " & _
                 "INNER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMVenue.VenueID " & _
                 " Where ToBeDeleted = 0 Order By VenueName1"

        Dim strVenueName As String = ""
        Dim strVenueID As String = ""

        Dim dtr As SqlDataReader = New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strSQL)

        Try
            While dtr.Read
                strVenueName = dtr("VenueName1")
                strVenueID = dtr("VenueID").ToString
                selVenues.Items.Add(New ListItem(strVenueName, strVenueID))
            End While
        Finally
            dtr.Close()
        End Try

        dtr = Nothing

    End Sub

    ''' <summary>
    ''' Same checks as the venue list, but every failure here goes to error 1002.
    ''' </summary>
    Public Sub CheckSecurityProfile()

        Dim objSecurityProfile As New AlreRen.belroLor.Library.CRMSecurityProfile
        objSecurityProfile.ConnectionString = strConnect
        objSecurityProfile.UserID = objUserDetails.UserID
        Dim int_DefaultCRMSecurityProfileID As Integer = oGlobalSettings.DefaultCRMSecurityProfileID

        ' Check to see if the user has any rights as far as Security Profiles are concerned in CRM.
        If objSecurityProfile.UserHasSecurityGroup = "" Then
            ' User has no security data

            Response.Redirect("crm_denied.aspx?errorid=1002")
        ElseIf objSecurityProfile.UserInSecurityGroup(int_DefaultCRMSecurityProfileID) = False Then
            ' If the user is trying to get to this page but do not have rights to VIEW 
            ' it as far as Security Profile. Sends the user to the main menu
            Response.Redirect("crm_denied.aspx?errorid=1002")
        ElseIf Not objSecurityProfile.CanViewRecords Then
            Response.Redirect("crm_denied.aspx?errorid=1002")
        End If

        objSecurityProfile = Nothing

    End Sub


End Class
