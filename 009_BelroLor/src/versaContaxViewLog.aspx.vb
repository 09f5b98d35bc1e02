' Shows the import log in the txtLog control on every page load. The log file name is joined to
' the GlobalSettings temp folder, and the file is read line by line, with a CRLF appended after
' each line.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library
Imports System.IO

Public Class versaContaxViewLog
    Inherits System.Web.UI.Page

    Private oGlobalSettings As New GlobalSettings
    Private _strDebugLogFileName As String = "versaContaxImport_Log.txt"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _strDebugLogFileName = oGlobalSettings.TempFolder & "\" & _strDebugLogFileName

        Try
            Dim sr As StreamReader = File.OpenText(_strDebugLogFileName)
            Do While sr.Peek() >= 0
                txtLog.Value = txtLog.Value & sr.ReadLine() & vbCrLf
            Loop
            sr.Close()
        Catch ex As Exception
            ' Any failure, such as a missing file, keeps the lines already read and appends a
            ' fixed message instead of raising an error.
            txtLog.Value = txtLog.Value & vbCrLf & "Unable to read the log file." & vbCrLf
        End Try
    End Sub

End Class
