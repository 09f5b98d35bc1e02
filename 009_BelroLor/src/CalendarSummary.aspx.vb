' Shows a summary of one calendar record. It first checks the application license and the user's
' security access, redirecting to an error, license or denied page when either fails. It then
' reads the record type and id from the query string and points the summary iframe at the print
' page for that type. The fields are set before the Select Case that uses them, and the page is
' data-bound last.
Imports AlreRen.belroLor.Library

Public Class CalendarSummary
    Inherits System.Web.UI.Page
    Public intRecordID As Integer = 0
    Public intRecordTypeID As Integer = 0
    Public oGlobalSettings As New GlobalSettings
    Dim strConnect As String = oGlobalSettings.ConnectionString
    Dim oSecurityCheck As New SecurityCheck
    Dim oUserDetails As New UserDetails

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim oApplicationLicense As New ApplicationLicense
            oApplicationLicense.ConnectionString = oGlobalSettings.ConnectionString

            ' A stored key is checked with CheckLicenseKey. Without one, a non-empty
            ' LicenseKeyError goes to the system error page and an empty one goes to the license
            ' page.
            If oApplicationLicense.GetLicenseKey = True Then
                oApplicationLicense.CheckLicenseKey("")
            Else
                If Not oApplicationLicense.LicenseKeyError = "" Then
                    Session("HD_ERROR") = oApplicationLicense.LicenseKeyError
                    Response.Redirect("../../SystemError.aspx")
                    Exit Sub
                Else

                    Response.Redirect("../../License.aspx?error=1")
                End If
            End If
        Catch ex As Exception
            Response.Write(ex.Source & " - " & ex.Message)
            Exit Sub
        End Try
        oSecurityCheck.ConnectionString = strConnect
        If Not oSecurityCheck.RunCheck = True Then
            Response.Redirect("../../denied.aspx")
        Else
            oUserDetails = Session("HD_USER")
        End If

        ' On postback these fields keep their initial 0, so the Case Else branch runs with record
        ' id 0.
        If Not Me.Page.IsPostBack Then
            If IsNumeric(Request.QueryString.Item("recordtypeid")) Then
                intRecordTypeID = Request.QueryString.Item("recordtypeid")
            Else
                ' A missing or non-numeric type falls back to 1, which Case Else handles. A
                ' non-numeric record id leaves 0.
                intRecordTypeID = 1
            End If
            If IsNumeric(Request.QueryString.Item("recordid")) Then
                intRecordID = Request.QueryString.Item("recordid")
            End If
        End If

        ' For example, recordtypeid=4&recordid=17 gives the SysLabel33 title and the source
        ' printproblem.aspx?problemid=17.
        Select Case intRecordTypeID
            Case 2
                ltrPageTitle.Text = "Task Summary"
                ifmSummary.Attributes.Item("src") = "../../printaction.aspx?taskid=" & intRecordID
            Case 4
                ltrPageTitle.Text = oGlobalSettings.SysLabels("SysLabel33") & " Summary"
                ifmSummary.Attributes.Item("src") = "../../printproblem.aspx?problemid=" & intRecordID
            Case 8

                ltrPageTitle.Text = oGlobalSettings.SysLabels("SysLabel41") & " Summary"
                ifmSummary.Attributes.Item("src") = "../../printchangerequest.aspx?changerequestid=" & intRecordID

            Case Else
                ltrPageTitle.Text = oGlobalSettings.SysLabels("SysLabel1") & " Summary"
                ifmSummary.Attributes.Item("src") = "../../printcall.aspx?callid=" & intRecordID
        End Select

        ' Runs after the title and iframe source are set, so any binding expressions see the final
        ' values.
        Me.Page.DataBind()
    End Sub

End Class
