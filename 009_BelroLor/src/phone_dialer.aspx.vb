' Places an outgoing call through a PBX server for the signed-in user, after a security check. It
' uses the user's extension and PIN, which are read from custom-field data matched on the session
' user's email. The telephone query value is cut down to digits, longer numbers get the external
' dial prefix, and the make_call URL is requested with a plain HTTP GET. Every outcome is reported
' in lblMessage, and the page is data-bound at the end.
Imports Microsoft.VisualBasic.CompareMethod
Imports Microsoft.VisualBasic.DateInterval
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Partial Class phone_dialer
    Inherits System.Web.UI.Page
    Private bln3CXIntegration As Boolean = AppConfiguration.Enable3CXIntegration
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If bln3CXIntegration = True Then


            Dim oSecCheck As New SecurityCheck
            oSecCheck.ConnectionString = strConnect

            ' A failed check redirects to denied.aspx, which ends the request before any lookup or
            ' dialing.
            If oSecCheck.RunCheck() = False Then
                Response.Redirect("denied.aspx")
            End If

            If Request.QueryString("telephone") <> "" Then

                Dim strPrefix As String = AppConfiguration.External3CXDialPrefix.ToString()
                Dim str3CXServerIP As String = AppConfiguration.ServerIP3CX
                Dim str3CXServerPort As String = AppConfiguration.ServerPort3CX.ToString()

                Dim telephone As String = Request.QueryString("telephone")

                Dim str3CXDialUrl As String = String.Empty
                Dim staff3CXExtension As String = String.Empty
                Dim staff3CXPin As String = String.Empty

                Dim strSQL As String = String.Empty
                Dim staff3CXDetails As SqlDataReader
                ' Returns the distinct name/value pairs of custom fields whose names start with
                ' "txt3CX", for ParentTypeID 2 and address number 1 whose EmailAddress1 matches.
                ' CustomData is cast to varchar(100).
                strSQL = "SELECT DISTINCT FieldName, CAST(CustomData As Varchar(100)) As CustomData FROM tbl_CustomControls INNER JOIN tbl_CustomControlFields ON tbl_CustomControlFields.ParentTypeID = tbl_CustomControls.ParentTypeID AND tbl_CustomControlFields.CustomTabID = tbl_CustomControls.TabID INNER JOIN tbl_CustomControlData ON tbl_CustomControlData.ParentTypeID = tbl_CustomControls.ParentTypeID AND tbl_CustomControlData.CustomTabID = tbl_CustomControls.TabID AND tbl_CustomControlData.CustomFieldID = tbl_CustomControlFields.FieldID INNER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentTypeID = tbl_CustomControls.ParentTypeID AND tbl_VCRMAddresses.ParentID = tbl_CustomControlData.ParentID AND tbl_VCRMAddresses.AddressNumber = 1 WHERE tbl_CustomControlFields.FieldName LIKE 'txt3CX%' AND tbl_CustomControls.ParentTypeID = 2 AND tbl_VCRMAddresses.EmailAddress1 = @Email"

                Dim db As New SqlDatabase(strConnect)
                Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
                ' Expects Session("HD_USER") to hold the signed-in UserDetails; its Email is bound
                ' as a parameter.
                db.AddInParameter(cmd, "@Email", DbType.String, CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).Email)
                staff3CXDetails = CType(db.ExecuteReader(cmd), SqlDataReader)

                ' When several rows share a field name, the last row read sets the value.
                While staff3CXDetails.Read()

                    If IsDBNull(staff3CXDetails("FieldName")) = False Then
                        Select Case CStr(staff3CXDetails("FieldName"))
                            Case "txt3CXExtension"
                                If IsDBNull(staff3CXDetails("CustomData")) = False Then

                                    staff3CXExtension = CType(staff3CXDetails("CustomData"), String)

                                End If
                            Case "txt3CXPassword"
                                If IsDBNull(staff3CXDetails("CustomData")) = False Then

                                    staff3CXPin = CType(staff3CXDetails("CustomData"), String)

                                End If
                        End Select
                    End If

                End While

                ' Closing the reader releases its connection before the outgoing call is made.
                staff3CXDetails.Close()
                staff3CXDetails = Nothing

                ' The URL is built only when an extension was found; the PIN may stay empty.
                ' [CALLTONUMBER] is filled in later.
                If String.IsNullOrEmpty(staff3CXExtension) = False Then
                    str3CXDialUrl = "http://" & str3CXServerIP & ":" & str3CXServerPort & "/ivr/PbxAPI.aspx?func=make_call&from=" & staff3CXExtension & "&to=[CALLTONUMBER]&pin=" & staff3CXPin

                End If

                ' A missing extension also ends here, so the user sees "Telephone number is
                ' required." in that case too.
                If String.IsNullOrEmpty(str3CXDialUrl) = False And String.IsNullOrEmpty(telephone) = False Then

                    Dim externalNumber As String = String.Empty
                    ' Every non-digit is removed. Example: "+44 (20) 7946-0000" becomes
                    ' "442079460000", which is 12 digits and so gets the prefix.
                    Dim r As New Regex("[^\d]")

                    externalNumber = r.Replace(telephone, "")
                    If Len(externalNumber) > 0 Then

                        ' Seven or more digits get the prefix; shorter numbers such as "201" are
                        ' dialed unchanged.
                        If Len(externalNumber) > 6 Then
                            ' stick on prefix for external calls
                            externalNumber = AppConfiguration.External3CXDialPrefix & externalNumber
                        End If

                        Dim dialUrl As String = Replace(str3CXDialUrl, "[CALLTONUMBER]", externalNumber)
                        Try
                            ' The response body is ignored. Only a WebException is caught, so any
                            ' other exception propagates.
                            Using client As New System.Net.WebClient()
                                client.DownloadString(dialUrl)
                            End Using
                            ' The number is HTML-encoded because it comes straight from the query
                            ' string.
                            lblMessage.Text = "Dialing " & Server.HtmlEncode(telephone) & "..."
                        Catch ex As System.Net.WebException
                            lblMessage.Text = "Unable to place the call. Please try again."
                        End Try
                        ' The hidden field gets the raw number whether or not the call request
                        ' succeeded.
                        hdnTelephone.Value = telephone

                    Else
                        lblMessage.Text = "Invalid telephone number to dial. Please check the number and try again."
                    End If

                Else
                    lblMessage.Text = "Telephone number is required."
                End If

            Else
                lblMessage.Text = "Telephone number is required."
            End If

        Else
            lblMessage.Text = "3CX Integration is not enabled."
        End If

        ' Runs on every branch that does not redirect, so the page's data-binding expressions are
        ' evaluated.
        Page.DataBind()

    End Sub


End Class
