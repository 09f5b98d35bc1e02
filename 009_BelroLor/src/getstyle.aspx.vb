' Serves a stylesheet as the response body. The file comes either from the "cssname" query value,
' looked up under ~/css with an optional per-user theme subfolder, or from a numeric "csstype"
' code mapped to a fixed file name in the application theme folder. Page_Load sets the response
' headers and runs the security check, which supplies both the theme and the user details. It then
' reads the chosen file whole and writes it out before ending the response. MapCssPath keeps
' cssname lookups inside the ~/css tree.
Imports System.IO
Imports AlreRen.belroLor.Library
Public Class getstyle
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Response.Clear()
        ' Expiring the content at once makes browsers fetch it again on each request, so a change
        ' of theme shows up without a stale copy.
        Response.Cache.SetExpires(Now)
        Response.ContentType = "text/css"
        Response.BufferOutput = True

        Dim cssFolder As String = String.Empty
        Dim themeFolder As String = String.Empty
        Dim cssFilename As String = String.Empty

        cssFolder = "~/css"

        Dim MySR As StreamReader

        Dim oSecurityCheck As SecurityCheck
        oSecurityCheck = New SecurityCheck
        oSecurityCheck.ConnectionString = strConnect
        ' The application theme subfolder is used only when RunCheck returns True; otherwise
        ' csstype files are read from ~/css itself.
        If oSecurityCheck.RunCheck() Then
            oGlobalSettings.ConnectionString = strConnect
            cssFolder = "~/css/" & oGlobalSettings.ApplicationTheme
        End If

        If Request.QueryString("cssname") <> "" Then
            ' A blank or "default" user theme (any case) reads straight from ~/css. Any other
            ' theme prefers its own copy and falls back to ~/css when that copy is missing.
            ' Example: theme "Blue" with cssname "a.css" first tries ~/css/theme/blue/a.css.
            If oSecurityCheck.UserDetails.UserTheme = "" Or oSecurityCheck.UserDetails.UserTheme.ToLower = "default" Then
                MySR = New StreamReader(MapCssPath("~/css/" + Request.QueryString("cssname")))
            Else
                If File.Exists(MapCssPath("~/css/theme/" + oSecurityCheck.UserDetails.UserTheme.ToLower + "/" + Request.QueryString("cssname"))) Then
                    MySR = New StreamReader(MapCssPath("~/css/theme/" + oSecurityCheck.UserDetails.UserTheme.ToLower + "/" + Request.QueryString("cssname")))
                Else
                    MySR = New StreamReader(MapCssPath("~/css/" + Request.QueryString("cssname")))
                End If
            End If
        Else
            ' A missing or unknown csstype falls to Case Else and serves osstyle.css; "-1" picks
            ' demo.css.
            Select Case LCase(Request.QueryString("csstype"))
                Case "1"
                    MySR = New StreamReader(Server.MapPath(cssFolder & "/osstyle.css"))
                Case "2"
                    MySR = New StreamReader(Server.MapPath(cssFolder & "/menustyle.css"))
                Case "3"
                    MySR = New StreamReader(Server.MapPath(cssFolder & "/dashboard.css"))
                Case "4"
                    MySR = New StreamReader(Server.MapPath(cssFolder & "/versaTutorial.min.css"))
                Case "5"
                    MySR = New StreamReader(Server.MapPath(cssFolder & "/versaChat.min.css"))
                Case "6"
                    MySR = New StreamReader(Server.MapPath(cssFolder & "/versaCal.css"))
                Case "7"
                    MySR = New StreamReader(Server.MapPath(cssFolder & "/dragdrop.css"))
                Case "8"
                    MySR = New StreamReader(Server.MapPath(cssFolder & "/kbsearch.css"))
                Case "9"
                    MySR = New StreamReader(Server.MapPath(cssFolder & "/kbview.css"))
                Case "10"
                    MySR = New StreamReader(Server.MapPath(cssFolder & "/reporting.css"))
                Case "11"
                    MySR = New StreamReader(Server.MapPath(cssFolder & "/starterpage.css"))
                Case "12"
                    MySR = New StreamReader(Server.MapPath(cssFolder & "/versaboard.css"))
                Case "13"
                    MySR = New StreamReader(Server.MapPath(cssFolder & "/versafct.css"))
                Case "14"
                    MySR = New StreamReader(Server.MapPath(cssFolder & "/versasurvey.css"))
                Case "15"
                    MySR = New StreamReader(Server.MapPath(cssFolder & "/eventcalendar.css"))
                Case "-1"
                    MySR = New StreamReader(Server.MapPath(cssFolder & "/demo.css"))
                Case Else
                    MySR = New StreamReader(Server.MapPath(cssFolder & "/osstyle.css"))
            End Select
        End If

        ' The whole file is read into memory before writing, and despite its name this variable
        ' holds the file contents.
        cssFilename = MySR.ReadToEnd()
        MySR.Dispose()
        oSecurityCheck = Nothing

        Response.Write(cssFilename)
        Response.Flush()
        ' Ending the response stops further page processing, so no page markup is added after the
        ' CSS.
        Response.End()

    End Sub

    ''' <summary>
    ''' Maps a virtual path and throws a 404 HttpException unless the absolute result lies inside
    ''' the ~/css folder.
    ''' </summary>
    Private Function MapCssPath(ByVal virtualPath As String) As String
        Dim basePath As String = Path.GetFullPath(Server.MapPath("~/css"))
        ' The trailing separator stops a sibling folder from passing the prefix test. Example:
        ' base "C:\site\css\" rejects "C:\site\cssx\a.css".
        If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            basePath &= Path.DirectorySeparatorChar
        End If
        ' GetFullPath resolves ".." segments before the comparison, so "~/css/../web.config" ends
        ' up outside the base and is rejected.
        Dim fullPath As String = Path.GetFullPath(Server.MapPath(virtualPath))
        ' The prefix match ignores letter case, so "CSS" and "css" in a path count as the same
        ' folder.
        If Not fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
            Throw New System.Web.HttpException(404, "Not found")
        End If
        Return fullPath
    End Function

End Class
