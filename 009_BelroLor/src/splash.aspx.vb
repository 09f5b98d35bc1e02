' Builds the start page. On first load it reads the build number from the database. It then sets
' hidden fields that tell the client whether and how to check for updates, and fills a system
' message when the license is near expiry or the community call count is high. Later steps
' overwrite the hidden-field values of earlier ones, so the order of the license checks and the
' query-string override decides the final state. A session flag marks that the update check was
' set up, and read-only properties expose metadata of the executing assembly.
Imports System
Imports System.Web.HttpServerUtility
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Class splash
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Passed only to the license object; GetBuildVersion uses the GlobalSettings connection string
    ''' instead.
    ''' </summary>
    Private strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Public ReadOnly Property [AsmName]() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Name.ToString()
        End Get
    End Property

    Public ReadOnly Property [AsmFQName]() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.FullName.ToString()
        End Get
    End Property

    Public ReadOnly Property CodeBase() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.CodeBase
        End Get
    End Property

    Public ReadOnly Property Copyright() As String
        Get
            ' GetCustomAttributes returns an empty array when the attribute is not declared, so
            ' attributes(0) would throw; each metadata property like this one requires the
            ' attribute on the assembly.
            Dim attributes As Object() = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyCopyrightAttribute), False)
            Return DirectCast(attributes(0), System.Reflection.AssemblyCopyrightAttribute).Copyright
        End Get
    End Property

    Public ReadOnly Property Company() As String
        Get
            Dim attributes As Object() = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyCompanyAttribute), False)
            Return DirectCast(attributes(0), System.Reflection.AssemblyCompanyAttribute).Company
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Dim attributes As Object() = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyDescriptionAttribute), False)
            Return DirectCast(attributes(0), System.Reflection.AssemblyDescriptionAttribute).Description
        End Get
    End Property

    Public ReadOnly Property Product() As String
        Get
            Dim attributes As Object() = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyProductAttribute), False)
            Return DirectCast(attributes(0), System.Reflection.AssemblyProductAttribute).Product
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Dim attributes As Object() = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyTitleAttribute), False)
            Return DirectCast(attributes(0), System.Reflection.AssemblyTitleAttribute).Title
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim oCurrentUser As New AlreRen.belroLor.Library.UserDetails

        ' Everything in this block runs only on the first request; on postback the hidden fields
        ' keep their posted values.
        If Not Me.Page.IsPostBack Then
            lblBuild.Text = GetBuildVersion()
            hdnCurrentVersion.Value = lblBuild.Text

            ' Plain And evaluates both sides. A forced check ("1") happens only when the setting
            ' is on and this session has not yet set its flag; otherwise the fields get "0" and
            ' "2".
            If oGlobalSettings.CheckUpdatesOnStartup And IsNothing(Session("CheckUpdates")) Then
                hdnForceCheck.Value = "1"
                hdnCheckForUpdates.Value = "1"
            Else
                hdnForceCheck.Value = "0"
                hdnCheckForUpdates.Value = "2"
            End If

            Dim appLicense As New AlreRen.belroLor.Library.ApplicationLicense
            appLicense.ConnectionString = strConnect

            If appLicense.CheckLicenseKey("") Then
                ' The remaining-days check is skipped entirely when NumDaysUntilExpiry is 2550 or
                ' more.
                If Not appLicense.NumDaysUntilExpiry >= 2550 Then
                    appLicense.CheckActivationKey("")
                    Dim NumDaysUntilExpiry As Integer
                    ' Remaining days are the licensed days minus the days since activation. For
                    ' example, 30 licensed days with activation 20 days ago gives 10, which is 15
                    ' or less, so the warning is shown and both update fields become "0".
                    NumDaysUntilExpiry = appLicense.NumDaysUntilExpiry - DateDiff(DateInterval.Day, appLicense.ActivationDate, Now)

                    If NumDaysUntilExpiry <= 15 Then
                        hdnForceCheck.Value = "0"
                        hdnCheckForUpdates.Value = "0"
                        hdnSysMsg.Value = "<div style=""float: left; display: inline;""><img src=""images/key.png"" alt="""" hspace=""0"" vspace=""0"" border=""0"" align=""absmiddle"" /></div><div class=""bold1"" style=""float: right; display: inline; width: 320px; left: 24px;"">belroLor will be expirying soon.<br /><br />You have " & NumDaysUntilExpiry.ToString & " day(s) remaining.<br /></span></div>"
                    End If
                End If

                ' AndAlso means Get_CallCount is queried only for license type 1. When both this
                ' and the expiry check apply, this message replaces the expiry message. The
                ' remaining count shown is 10000 minus the call count, so a count of 8200 displays
                ' 1800.
                If appLicense.LicenseTypeID = 1 AndAlso appLicense.Get_CallCount() > 8000 Then
                    hdnForceCheck.Value = "0"
                    hdnCheckForUpdates.Value = "0"
                    hdnSysMsg.Value = "<div style=""float: left; display: inline;""><img src=""images/warning.png"" alt="""" hspace=""0"" vspace=""0"" border=""0"" align=""absmiddle"" style=""float: left; display: inline;"" /></div><div class=""bold1"" style=""float: right; display: inline; width: 320px; left: 24px;"">Community Edition Limitation of 10,000 " & CStr(oGlobalSettings.SysLabels("SysLabel21")).ToLower & " is approaching. <br />If you wish to continue to using belroLor, please consider purchasing a valid edition.<br /><br />Please visit <a class=""bold1"" href=""http://www.helpdesk-product.example/community"" target=""_blank"">http://www.helpdesk-product.example</a> for different edition comparison.<br /><br />You currently have " & (10000 - appLicense.Get_CallCount()).ToString & " " & CStr(oGlobalSettings.SysLabels("SysLabel1")).ToLower & "(s) remaining.<br /></div>"
                End If
            End If

            ' A forcecheck=1 query value overrides everything above, including the "0" values set
            ' by the license warnings.
            If Request.QueryString("forcecheck") = "1" Then
                hdnForceCheck.Value = "1"
                hdnCheckForUpdates.Value = "1"
            End If
        End If

        ' This is skipped only when the session flag exists, hdnForceCheck is not "1", and
        ' hdnCheckForUpdates is neither "1" nor "2", as after a license warning in a session that
        ' already checked.
        If IsNothing(Session("CheckUpdates")) Or hdnForceCheck.Value = "1" Or hdnCheckForUpdates.Value = "1" Or hdnCheckForUpdates.Value = "2" Then
            With Request.Browser
                hdnClientBrowser.Value = .Browser & " (version " & .Version & ")"
            End With
            ' Once set, later first-loads in the same session take the "0"/"2" branch above unless
            ' forcecheck=1 is passed.
            Session("CheckUpdates") = "1"
        End If

        Me.Page.DataBind()
    End Sub

    ''' <summary>
    ''' Returns the CurrentVersion of the first row read, or an empty string when the table has no
    ''' rows or the value is NULL.
    ''' </summary>
    Public Function GetBuildVersion() As String
        Dim strSQL As String = ""
        Dim strBuildNumber As String = ""
        Dim drData As SqlDataReader

        strSQL = "SELECT CurrentVersion " & _
                 "FROM tbl_CurrentVersion "

        ' ExecuteReader returns an IDataReader, so it is cast to reach the SqlDataReader members.
        drData = DirectCast(New SqlDatabase(oGlobalSettings.ConnectionString).ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        If drData.Read Then
            If Not IsDBNull(drData("CurrentVersion")) Then strBuildNumber = CStr(drData("CurrentVersion"))
        End If

        ' The reader is closed before returning so its connection is released.
        drData.Close()
        drData = Nothing

        Return strBuildNumber
    End Function
End Class
