Imports System.Web
Imports System.Web.SessionState
Imports System.Configuration
Imports Sid.SpellChecker
Imports System.Globalization
Imports System.Threading
Imports AlreRen.belroLor
Public Class [Global]
    Inherits System.Web.HttpApplication
    Public sc As SpellChk

#Region " Component Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region


    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)


        ' Fires when the application is started
        Dim objGlobalSettings As New Library.GlobalSettings
        objGlobalSettings.ConnectionString = AppConfiguration.ConnectionStringSettings.ConnectionString
        Try

            objGlobalSettings.LoadGlobalSettings()
            Dim strLexiconFile As String = objGlobalSettings.LexiconFile
            sc = New SpellChk(strLexiconFile)
            sc.loadLexiconFromDatabase(objGlobalSettings.ConnectionString)

            Application.Lock()
            Application.Item("sc") = sc
            Application.UnLock()
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try
        objGlobalSettings = Nothing
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)

        ' Fires when the session is started
        Try

            If Request.UserLanguages.Length > 0 Then
                Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture(Request.UserLanguages(0))
            End If
        Catch ex As Exception
        End Try
    End Sub


    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)

        ' Fires at the beginning of each request

    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)

        ' Fires upon attempting to authenticate the use

    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)

        ' Fires when an error occurs

    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)

        ' Fires when the session ends

    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)

        ' Fires when the application ends

    End Sub

End Class
