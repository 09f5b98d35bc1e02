' Holds the manage_queue page's per-instance state: SQL text, a connection string, a counter, a
' flag, a dataset and helper objects, all created anew with each page instance.
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library
Imports BelroLor.Security
Imports O365

Partial Public Class manage_queue
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Field initializers run as part of this constructor, so each new page reads the connection
    ''' string and builds its helper objects here.
    ''' </summary>
    Public Sub New()
    End Sub

    Dim strSQL As String = String.Empty
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString

    Dim intAlertUnits As Integer = 0
    Dim blnCloneQueue As Boolean = False
    Dim dsUpdateTemplates As New DataSet()
    Dim oSecurityCheck As New SecurityCheck()
    Dim oUtils As New AlreRen.belroLor.Library.utils1()
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings()

End Class
