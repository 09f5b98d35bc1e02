' Shows a locked-record page and decides whether its Unlock button stays visible. Every request
' runs the security check first: a failure redirects to denied.aspx, and a pass stores the user's
' ID and authentication token in public fields. On the first request the page copies recordtypeid
' and recordid into hidden fields and HTML-encodes the lockedby value. For non-administrators it
' then finds the record's queue and hides btnUnlock unless the user's security profile for that
' queue allows unlocking. Page.DataBind runs last on every request.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class locked_record
    Inherits System.Web.UI.Page
    Private strConnect As String = String.Empty
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnRecordID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnRecordTypeID As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnUnlock As System.Web.UI.HtmlControls.HtmlInputButton
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Public RecordLockedBy As String = String.Empty
    Public gToken As String = String.Empty
    Public gUserID As Integer = -1

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intRecordID As Integer
        Dim intQueueID As Integer

        strConnect = oGlobalSettings.ConnectionString

        Dim oSecurityCheck As New SecurityCheck

        'set the database connection string
        oSecurityCheck.ConnectionString = strConnect

        If oSecurityCheck.RunCheck() = False Then
            ' Response.Redirect ends the request here, so gUserID and gToken are set only for
            ' users who pass the check.
            Response.Redirect("denied.aspx")
        Else
            gUserID = oSecurityCheck.UserID
            gToken = oSecurityCheck.UserDetails.AuthenticationToken
        End If

        If Page.IsPostBack = False Then

            If IsNumeric(Request.QueryString("recordtypeid")) Then
                ' Round-tripping through CInt stores the number in normalised form, e.g. "007" is
                ' stored as "7".
                hdnRecordTypeID.Value = CStr(CInt(Request.QueryString("recordtypeid")))
            End If

            If IsNumeric(Request.QueryString("recordid")) Then
                hdnRecordID.Value = CStr(CInt(Request.QueryString("recordid")))
            End If

            ' Both values must be numeric; otherwise none of the steps below run and btnUnlock
            ' keeps the visibility the page declares.
            If IsNumeric(hdnRecordID.Value) And IsNumeric(hdnRecordTypeID.Value) Then

                ' Encoded before it is stored in the public field that data binding can read.
                RecordLockedBy = Server.HtmlEncode(Request.QueryString("lockedby"))

                intRecordID = CInt(hdnRecordID.Value)

                ' if the user isn't an admin check that they can unlock the record
                If oSecurityCheck.IsAdministrator() = False Then
                    Dim intPermit As Integer = 0
                    Dim oSecurityProfile As New AlreRen.belroLor.Library.SecurityProfile

                    oSecurityProfile.ConnectionString = strConnect

                    ' Each branch loads the record only to read its queue. If the type matches no
                    ' case or the load fails, intQueueID stays 0, and the profile lookup below
                    ' uses queue 0.
                    Select Case CInt(hdnRecordTypeID.Value)
                        Case RecordTypes.Calls
                            Dim oCallDetail As New AlreRen.belroLor.Library.CallDetails
                            oCallDetail.ConnectionString = strConnect
                            oCallDetail.CallID = intRecordID
                            If oCallDetail.GetCallDetails() Then
                                intQueueID = oCallDetail.QueueID
                            End If
                            oCallDetail = Nothing
                        Case RecordTypes.Problems
                            Dim oProblemDetails As New AlreRen.belroLor.Library.ProblemDetails
                            oProblemDetails.ConnectionString = strConnect
                            oProblemDetails.Problem = CStr(intRecordID)
                            If oProblemDetails.GetProblemDetails Then
                                intQueueID = oProblemDetails.QueueID
                            End If
                            oProblemDetails = Nothing
                        Case RecordTypes.ChangeRequests
                            Dim oChangeRequestDetails As New AlreRen.belroLor.Library.ChangeRequestDetails
                            oChangeRequestDetails.ConnectionString = strConnect
                            oChangeRequestDetails.ChangeRequestID = intRecordID
                            If oChangeRequestDetails.GetChangeRequestDetails Then
                                intQueueID = oChangeRequestDetails.QueueID
                            End If
                    End Select

                    ' check their security profile for the queue and if they can unlock records
                    If oSecurityProfile.Get_UserSecurityProfile(gUserID, intQueueID) Then

                        ' The same UnlockCalls flag decides unlocking for every record type here,
                        ' not only for calls.
                        If oSecurityProfile.UnlockCalls = False Then
                            ' user can't unlock records
                            btnUnlock.Visible = False
                        End If

                    Else
                        ' user not found in queue
                        btnUnlock.Visible = False
                    End If

                    oSecurityProfile = Nothing

                End If

            End If

        End If
        oSecurityCheck = Nothing

        ' Binding also runs on postbacks, after the public fields above are set.
        Page.DataBind()

    End Sub

End Class
