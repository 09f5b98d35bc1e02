''' <summary>
''' Serves one of three bundled minified scripts as JavaScript, chosen by the numeric jstype query
''' value, after swapping bracketed placeholder tokens for texts held in GlobalSettings. Page_Load
''' reads the whole file into memory and runs one replace pass per settings collection. It then
''' writes the result and ends the response. Every substituted text goes through XMLSafe first, so
''' markup characters in a label reach the script entity-encoded.
''' </summary>
Public Class getjsfile
    Inherits System.Web.UI.Page
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Response.Clear()
        ' Expiring the response at once makes clients fetch it again, so changed labels appear on
        ' the next request instead of a cached copy.
        Response.Cache.SetExpires(Now())
        Response.ContentType = "text/javascript"
        Response.BufferOutput = True

        Dim strScriptsFolder As String = String.Empty
        Dim strCustomerFolder As String = String.Empty
        Dim strFile As String = String.Empty
        strScriptsFolder = "~/scripts/"

        Dim objReader As System.IO.StreamReader = Nothing
        Dim jstype As Integer = CInt(Request.QueryString("jstype"))
        Select Case jstype
            Case 1
                objReader = New System.IO.StreamReader(Server.MapPath(strScriptsFolder & "versaContextMenu.min.js"))
            Case 2
                objReader = New System.IO.StreamReader(Server.MapPath(strScriptsFolder & "versaGrid.min.js"))
            Case 3
                objReader = New System.IO.StreamReader(Server.MapPath(strScriptsFolder & "virtualTour.min.js"))
        End Select
        strFile = objReader.ReadToEnd()

        'Replace the system labels //
        Dim strSysKey As String = ""
        Dim intSysKey As Integer = 0
        Dim strSysText As String = String.Empty
        Dim strFindText As String = String.Empty
        For Each strSysKey In oGlobalSettings.SysLabels.Keys
            ' Keys are expected as "SysLabel" plus a number. The prefix removal is case-sensitive,
            ' and CInt normalises the rest, so key "SysLabel07" yields the token "[SYSLABEL7]".
            intSysKey = CInt(Replace(strSysKey, "SysLabel", ""))
            strSysText = XMLSafe(CStr(oGlobalSettings.SysLabels.Item(strSysKey)))
            strFindText = "[SYSLABEL" & intSysKey.ToString() & "]"
            ' CompareMethod.Text makes the match case-insensitive, and start 1 with count -1
            ' replaces every occurrence, so "[syslabel7]" is substituted too.
            strFile = Replace(strFile, strFindText, strSysText, 1, -1, CompareMethod.Text)
        Next
        For Each strSysKey In oGlobalSettings.SysCallStatus.Keys
            intSysKey = CInt(strSysKey)
            strSysText = XMLSafe(CStr(oGlobalSettings.SysCallStatus.Item(intSysKey)))
            strFindText = "[SYSCALLSTATUS" & intSysKey.ToString() & "]"
            strFile = Replace(strFile, strFindText, strSysText, 1, -1, CompareMethod.Text)
        Next
        For Each strSysKey In oGlobalSettings.SysCallStatus.Keys
            intSysKey = CInt(strSysKey)
            strSysText = XMLSafe(CStr(oGlobalSettings.SysCallStatus.Item(intSysKey)))
            strFindText = "[SYSPROBLEMSTATUS" & intSysKey.ToString() & "]"
            strFile = Replace(strFile, strFindText, strSysText, 1, -1, CompareMethod.Text)
        Next
        For Each strSysKey In oGlobalSettings.SysCallStatus.Keys
            intSysKey = CInt(strSysKey)
            strSysText = XMLSafe(CStr(oGlobalSettings.SysCallStatus.Item(intSysKey)))
            strFindText = "[SYSCHANGEREQUESTSTATUS" & intSysKey.ToString() & "]"
            strFile = Replace(strFile, strFindText, strSysText, 1, -1, CompareMethod.Text)
        Next

        objReader.Dispose()
        Response.Write(strFile)

        ' Flush sends the buffered script, and End stops the page so nothing further is appended
        ' to it.
        Response.Flush()
        Response.End()
    End Sub

    Public Function XMLSafe(ByVal strIn As Object) As String
        ' PURPOSE: TAKES AN INPUT STRING AND ENCODES IT FOR XML COMPATIBILITY
        ' The '&' must be done first so that it's ill in the correct order below //
        strIn = Replace(CStr(strIn), "&", "&amp;")
        strIn = Replace(CStr(strIn), ">", "&gt;")
        strIn = Replace(CStr(strIn), "<", "&lt;")

        ' RETURN VALUE //
        Return CStr(strIn)

    End Function

End Class
