Imports Owin
Imports AlreRen.belroLor.Library

Public Class Startup
    ''' <summary>
    ''' OWIN calls this once at startup, and all middleware setup goes through ConfigureAuth.
    ''' </summary>
    Public Sub Configuration(app As IAppBuilder)
        ConfigureAuth(app)
    End Sub

    Public oGlobalSettings As New GlobalSettings

    Public Sub ConfigureAuth(app As IAppBuilder)
        ' For more information on configuring authentication, please visit http://go.microsoft.com/fwlink/?LinkId=301864
    End Sub

End Class
