' Lets administrators mark or unmark venues for deletion. Page_Load sends the user to the denial
' page when CRM events are disabled, when the security check fails, or when the user is not an
' administrator. On a postback it reads two hidden fields, a delete flag and a venue ID, and
' updates that venue's ToBeDeleted column. It then redirects back to this page, so the list
' reloads with a plain GET.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.Common


Partial Public Class MainVenues
    Inherits System.Web.UI.Page
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Field initializers run in declaration order, so oGlobalSettings exists before its CRMDSN is
    ''' read here.
    ''' </summary>
    Private strConnect As String = oGlobalSettings.CRMDSN
    Private strSQL As String
    Private objUserDetails As New AlreRen.belroLor.Library.UserDetails
    Private objSecurityCheck As New SecurityCheck
    Private objSecurityProfile As New AlreRen.belroLor.Library.CRMSecurityProfile


    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not AppConfiguration.EnableCRMEvents Then
            ' Response.Redirect ends the request, so none of the later checks or updates run.
            Response.Redirect("crm_denied.aspx?errorid=1003")
        End If

        objSecurityCheck.ConnectionString = strConnect
        If objSecurityCheck.RunCheck() = False Then
            Response.Redirect("crm_denied.aspx?ErrorID=1001")
        Else
            If objSecurityCheck.IsAdministrator() Then
                objUserDetails = objSecurityCheck.UserDetails
                objSecurityProfile.ConnectionString = strConnect
                objSecurityProfile.UserID = objUserDetails.UserID
            Else
                Response.Redirect("crm_denied.aspx?ErrorID=1001")
            End If
        End If


        If Me.Page.IsPostBack Then
            ' Both fields must be set, and IsNumeric guards the CInt conversions below; a flag
            ' other than 1 or -1, such as 0, changes nothing.
            If IsNumeric(hdnDelete.Value) AndAlso hdnVenueID.Value <> "" Then
                Dim db As New SqlDatabase(strConnect)

                If CInt(hdnDelete.Value) = 1 Then
                    strSQL = "Update tbl_VCRMVenue Set ToBeDeleted = 1 Where VenueID = @VenueID"
                    Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
                    db.AddInParameter(cmd, "@VenueID", DbType.String, hdnVenueID.Value)
                    db.ExecuteNonQuery(cmd)
                ElseIf CInt(hdnDelete.Value) = -1 Then
                    ' A flag of -1 restores a venue that was marked for deletion.
                    strSQL = "Update tbl_VCRMVenue Set ToBeDeleted = 0 Where VenueID = @VenueID"
                    Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
                    db.AddInParameter(cmd, "@VenueID", DbType.String, hdnVenueID.Value)
                    db.ExecuteNonQuery(cmd)
                End If
            End If
            ' This runs after every postback, whether or not an update was made.
            Response.Redirect("MainVenues.aspx")
        End If

    End Sub

End Class
