' Serves a Remote Desktop connection file for a computer named in the query string. It first
' requires module 5 to be licensed and the user to pass the security check and be allowed to
' manage assets. It then fills the rdpsettings.ini template with the cleaned name and writes it as
' a .rdp download.
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports System.Net.Http
Imports System.Web
Imports System.Web.Http

Public Class RDPConnection
    Inherits System.Web.UI.Page

    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Private oSecurityCheck As New SecurityCheck

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        Dim m3 As Boolean = False
        Dim oP As New AlreRen.belroLor.Library.ApplicationLicense
        oP.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        If (oP.CheckLicenseKey("")) Then
            m3 = oP.CheckModule(5)
        End If
        oP = Nothing
        ' m3 stays False when the key check fails, so an invalid key also redirects here; Redirect
        ' without a second argument ends the response.
        If (m3 = False) Then
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=5")
        End If

        If (oSecurityCheck.RunCheck() = False) Then
            Response.Redirect("../../denied.aspx")
        Else
            If (oSecurityCheck.UserDetails.CanManageAssets = False) Then
                Response.Redirect("../../denied.aspx")
            End If
        End If

        'This aspx page creates a stream so they can open the rdp 
        Dim computerName As String = String.Empty
        If (Page.IsPostBack = False) Then
            If (Request.QueryString("computername") <> "") Then
                ' Stripping control characters such as CR and LF keeps the name from splitting the
                ' Content-Disposition header or adding lines to the file.
                computerName = RemoveControlCharacters(Request.QueryString("computername"))


                ' If the template is missing, nothing is written and the response body is empty.
                If File.Exists(Server.MapPath("rdpsettings.ini")) Then
                    Dim sTemplate As String = String.Empty
                    Using stream As New StreamReader(Server.MapPath("rdpsettings.ini"))
                        sTemplate = stream.ReadToEnd()
                    End Using

                    ' CompareMethod.Text matches the placeholder case-insensitively and replaces
                    ' every occurrence.
                    sTemplate = Replace(sTemplate, "[COMPUTERNAME]", computerName, , , CompareMethod.Text)

                    ' ASCII encoding turns any non-ASCII character into '?'.
                    Dim fileBytes() As Byte = System.Text.ASCIIEncoding.ASCII.GetBytes(sTemplate)
                    Response.Clear()
                    Response.ContentType = "application/x-rdp"
                    Response.AddHeader("Content-Disposition", "filename=" & computerName & ".rdp")
                    Response.AddHeader("Content-Length", CStr(fileBytes.Length))
                    Response.BinaryWrite(fileBytes)
                End If
            End If
        End If
        HttpContext.Current.ApplicationInstance.CompleteRequest()
    End Sub

    ''' <summary>
    ''' Keeps the other characters in order, so "PC01" followed by CR and LF becomes "PC01".
    ''' </summary>
    Private Shared Function RemoveControlCharacters(ByVal value As String) As String
        Dim sb As New StringBuilder(value.Length)
        For Each c As Char In value
            If Not Char.IsControl(c) Then
                sb.Append(c)
            End If
        Next
        Return sb.ToString()
    End Function

End Class
