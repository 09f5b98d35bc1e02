' Renders an administrator-only system information page showing license limits, waiting email
' counts, the spell-check word count, the last-seen times of background services and, when the
' debug label is visible, a dump of the global settings. Two hidden fields drive postbacks.
' hdnReload chooses between reapplying the application theme, which copies its css, scripts,
' images and module folders over the site's own, and rebuilding the spell-check lexicon.
' hdnRestart names a service whose restart flag is set in a service state table. Page_Load runs
' those actions before reading the license and service state, so the page reflects any change just
' made, and then clears both fields. Database work goes through Enterprise Library's SqlDatabase,
' using either the main connection string or the CRM connection string from GlobalSettings.
Imports System.IO
Imports System.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Imports AlreRen.belroLor.Library
Imports Sid.SpellChecker

Partial Class sysinfo
    Inherits System.Web.UI.Page

    Dim strSQL As String = String.Empty
    ''' <summary>
    ''' Read once when the page object is built and shared by the date formatter, the security
    ''' check, the license, the waiting email query, the lexicon load and the non-CRM restart
    ''' updates.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim intRegion As Integer = 0
    ''' <summary>
    ''' Public so inline binding expressions in the markup can read it after the DataBind call at
    ''' the end of Page_Load; it holds -1 when the query fails.
    ''' </summary>
    Public intWaitingEmail As Integer = 0
    Public intCRMWaitingEmail As Integer = 0
    ''' <summary>
    ''' Takes its connection string from oGlobalSettings.ConnectionString in Page_Load rather than
    ''' from strConnect.
    ''' </summary>
    Dim oServiceState As New ServiceState()
    Dim oDateFormat As DateFormatTools
    Dim oSecurityCheck As New SecurityCheck()
    ''' <summary>
    ''' Assigned only by ReloadLexiconFile, which also stores the same object in application state
    ''' under "sc".
    ''' </summary>
    Public sc As SpellChk
    Public oGlobalSettings As New GlobalSettings()

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        oServiceState.ConnectionString = oGlobalSettings.ConnectionString
        oDateFormat = New DateFormatTools(strConnect)
        oSecurityCheck.ConnectionString = strConnect
        ' A failed check and a non-administrator user both lead to denied.aspx.
        If oSecurityCheck.RunCheck() Then
            If Not oSecurityCheck.IsAdministrator() Then
                Response.Redirect("denied.aspx")
            End If
        Else
            Response.Redirect("denied.aspx")
        End If

        If Me.Page.IsPostBack Then
            ' Non-numeric values skip both reload actions; 1 reapplies the theme, 2 rebuilds the
            ' lexicon, and any other number does nothing.
            If IsNumeric(hdnReload.Value) Then
                Select Case CInt(hdnReload.Value)
                    Case 1
                        'reload global settings and the application theme
                        oGlobalSettings.LoadGlobalSettings()

                        ' Any IO failure stops the copy at that point, but steps already done stay
                        ' applied; the error reaches the client through hdnAppTheme and the rest
                        ' of the page still loads.
                        Try
                            'Deal with application theme loading
                            If oGlobalSettings.ApplicationTheme <> "" Then
                                'only copy the CSS files if we have to
                                If Directory.Exists(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/css")) Then
                                    ' delete existing CSS files
                                    Dim di As New DirectoryInfo(Server.MapPath("~/css"))
                                    ' Existing stylesheets are deleted first so none from the
                                    ' previous theme survive, but only when the new theme has a
                                    ' css folder; otherwise the current stylesheets stay as they
                                    ' are.
                                    For Each cssFile As FileInfo In di.GetFiles("*.css")
                                        cssFile.Delete()
                                    Next
                                    'Copy from theme directory
                                    Dim themeDir As New DirectoryInfo(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/css"))
                                    For Each cssFile As FileInfo In themeDir.GetFiles("*.css")
                                        cssFile.CopyTo(Server.MapPath("~/css/" & cssFile.Name), True)
                                    Next
                                End If
                                'Copy JS files from theme directory
                                If Directory.Exists(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/scripts")) Then
                                    Dim themeDir As New DirectoryInfo(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/scripts"))
                                    ' Scripts are overwritten by name but not deleted first, so
                                    ' scripts with other names from an earlier theme remain.
                                    For Each jsFile As FileInfo In themeDir.GetFiles("*.js")
                                        jsFile.CopyTo(Server.MapPath("~/scripts/" & jsFile.Name), True)
                                    Next
                                End If

                                'Deal with images
                                If Directory.Exists(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/images")) Then
                                    ' Merges the theme images into ~/images recursively,
                                    ' overwriting same-named files and leaving others in place.
                                    DirectoryCopy(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/images"), Server.MapPath("~/images"), True)
                                End If

                                'Deal with modules
                                If Directory.Exists(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/modules")) Then
                                    ' DirectoryCopy returns quietly when the source folder is
                                    ' missing, so a theme supplies only the module folders it
                                    ' wants to replace.
                                    DirectoryCopy(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/modules/Dashboard"), Server.MapPath("~/modules/Dashboard"), True)
                                    DirectoryCopy(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/modules/helpdesk_kb"), Server.MapPath("~/modules/helpdesk_kb"), True)


                                    DirectoryCopy(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/modules/versaAssets"), Server.MapPath("~/modules/versaAssets"), True)
                                    DirectoryCopy(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/modules/versaBoard"), Server.MapPath("~/modules/versaBoard"), True)
                                    DirectoryCopy(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/modules/velveRex"), Server.MapPath("~/modules/velveRex"), True)
                                    DirectoryCopy(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/modules/versaEdit"), Server.MapPath("~/modules/versaEdit"), True)
                                    DirectoryCopy(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/modules/belroLorLite"), Server.MapPath("~/modules/belroLorLite"), True)
                                    DirectoryCopy(Server.MapPath("~/ApplicationThemes/" & oGlobalSettings.ApplicationTheme & "/modules/versaSurvey"), Server.MapPath("~/modules/versaSurvey"), True)
                                End If
                            End If
                        Catch ex As Exception
                            ' The "-1|" prefix followed by the exception message is how the
                            ' failure is passed back in the hidden field.
                            hdnAppTheme.Value = "-1|" & ex.Message
                        End Try

                    Case 2
                        'reload spell check
                        Call ReloadLexiconFile()
                End Select
            End If

            ' Any numeric value triggers a restart, and RestartWindowsServices reads the same
            ' field to choose the service.
            If IsNumeric(hdnRestart.Value) Then
                'Call the stored procedure that hits the service state table
                Call RestartWindowsServices()
            End If
        End If

        ' Read after a possible settings reload so that date formatting uses the reloaded region.
        intRegion = oGlobalSettings.Region

        Dim objAppLicense As New ApplicationLicense()
        objAppLicense.ConnectionString = strConnect
        ' The license is cached in application state only when a key is retrieved; the labels
        ' below are filled from this object either way.
        If objAppLicense.GetLicenseKey() Then
            objAppLicense.CheckLicenseKey()

            Application.Lock()
            Application("HD_APPLICENSE") = objAppLicense
            Application.UnLock()
        End If

        lblLicenseKey.Text = objAppLicense.LicenseKey

        lblLicenseType.Text = objAppLicense.LicenseType

        ' Each limit is compared with a fixed value that is shown as "Unlimited"; any other value
        ' is printed as it is.
        If (objAppLicense.NumDaysUntilExpiry = 2550) Then
            lblDaysUntilExpiry.Text = "Unlimited"
        Else
            objAppLicense.CheckActivationKey()
            ' CheckActivationKey runs before ActivationDate is read; for example, activation 10
            ' days ago with a limit of 30 shows "10 of 30".
            lblDaysUntilExpiry.Text = DateDiff(DateInterval.Day, objAppLicense.ActivationDate, Now).ToString & " of " & objAppLicense.NumDaysUntilExpiry.ToString
        End If

        If (objAppLicense.MaxUsers = 4095) Then
            lblLicenseUsers.Text = "Unlimited"
        Else
            lblLicenseUsers.Text = objAppLicense.MaxUsers.ToString
        End If

        If (objAppLicense.MaxQueues = 255) Then
            lblLicenseQueues.Text = "Unlimited"
        Else
            lblLicenseQueues.Text = objAppLicense.MaxQueues.ToString
        End If

        If (objAppLicense.MaxPortals = 15) Then
            lblLicenseConnects.Text = "Unlimited"
        Else
            lblLicenseConnects.Text = objAppLicense.MaxPortals.ToString
        End If

        If (objAppLicense.NumAgentAssets = 2550) Then
            lblAssetsNodes.Text = "Unlimited"
        Else
            lblAssetsNodes.Text = objAppLicense.NumAgentAssets.ToString
        End If

        ' Both counts come back as -1 on any failure rather than throwing.
        intWaitingEmail = Get_WaitingEmail()
        intCRMWaitingEmail = Get_VCRM_WaitingEmail()

        ' Must run before the service state properties are read into the labels further down.
        oServiceState.GetServiceState()
        oDateFormat.Region = intRegion

        lblServerDateTime.Text = oDateFormat.DisplayFormat(Now(), True)

        'use velveRex service state table for date time if CRM license...
        Try
            ' The empty Catch means a missing or unreachable CRM database leaves these labels at
            ' their markup defaults, and a False result from GetServiceState does the same.
            Dim oCRMServiceState As New CRMServiceState()
            oCRMServiceState.ConnectionString = oGlobalSettings.CRMDSN
            If oCRMServiceState.GetServiceState() Then
                lblBriteLio.Text = oDateFormat.DisplayFormat(oCRMServiceState.BriteLio, True)
                lblVelveRexMailIn.Text = oDateFormat.DisplayFormat(oCRMServiceState.velveRexMailIn, True)
                If (oCRMServiceState.velveRexMailInRestart = False) Then
                    ' The number passed to cmdRestartService becomes hdnRestart on postback and
                    ' must match a Case in RestartWindowsServices; a flag that is already set
                    ' shows "Pending Restart..." instead of a link.
                    lblVelveRexMailInRestart.Text = "<a href=""javascript:cmdRestartService(5);"">Restart</a>"
                Else
                    lblVelveRexMailInRestart.Text = "Pending Restart..."
                End If
                If (oCRMServiceState.BriteLioRestart = False) Then
                    lblBriteLioRestart.Text = "<a href=""javascript:cmdRestartService(6);"">Restart</a>"
                Else
                    lblBriteLioRestart.Text = "Pending Restart..."
                End If

            End If
            oCRMServiceState = Nothing
        Catch
        End Try

        Dim wordCount As String = ""

        Try
            ' Throws if application state has no "sc" entry or holds another type; either case is
            ' shown as an error message instead of a count.
            wordCount = CType(Application("sc"), SpellChk).getWordListWordCount
        Catch ex As Exception
            wordCount = "Error determining word count"
        End Try

        lblWordCount.Text = wordCount


        lblBelroLorServiceMonitor.Text = oDateFormat.DisplayFormat(oServiceState.BelroLorServiceMonitor, True)
        lblDalvaRia.Text = oDateFormat.DisplayFormat(oServiceState.DalvaRia, True)
        lblObnoTia.Text = oDateFormat.DisplayFormat(oServiceState.ObnoTia, True)
        lblBelroLorScheduler.Text = oDateFormat.DisplayFormat(oServiceState.BelroLorScheduler, True)
        lblBelroLorReplication.Text = oDateFormat.DisplayFormat(oServiceState.BelroLorReplication, True)

        If (oServiceState.DalvaRiaRestart = False) Then
            lblDalvaRiaRestart.Text = "<a href=""javascript:cmdRestartService(1);"">Restart</a>"
        Else
            lblDalvaRiaRestart.Text = "Pending Restart..."
        End If

        If (oServiceState.ObnoTiaRestart = False) Then
            lblObnoTiaRestart.Text = "<a href=""javascript:cmdRestartService(2);"">Restart</a>"
        Else
            lblObnoTiaRestart.Text = "Pending Restart..."
        End If

        If (oServiceState.BelroLorSchedulerRestart = False) Then
            lblBelroLorSchedulerRestart.Text = "<a href=""javascript:cmdRestartService(3);"">Restart</a>"
        Else
            lblBelroLorSchedulerRestart.Text = "Pending Restart..."
        End If


        objAppLicense = Nothing

        Dim strDebugString As String = ""
        If lblDebug.Visible Then
            ' Reflects over the public properties of the settings object and lists only those of
            ' type String, Int32 or Boolean.
            Dim PI() As Reflection.PropertyInfo = oGlobalSettings.GetType().GetProperties()
            Dim p As Reflection.PropertyInfo
            Dim strString As String = String.Empty

            strDebugString = "<table border=""1"" cellpadding=""6"" cellspacing=""0"" class=""datagrid"" bordercolor=""#cdcdcd"">" _
                & "<tr><td align=""left"" valign=""top"" class=""datagridHeader"" width=""100"">Name</td>" _
                & "<td align=""left"" valign=""top"" class=""datagridHeader"">Value</td></tr>"

            For Each p In PI
                If p.PropertyType.ToString() = "System.String" Or p.PropertyType.ToString() = "System.Int32" Or p.PropertyType.ToString() = "System.Boolean" Then
                    strString = CStr(p.GetValue(oGlobalSettings, Nothing))
                    ' & is replaced first so the entities added next are not encoded again; "a<b"
                    ' becomes "a&lt;b", not "a&amp;lt;b".
                    strString = Replace(strString, "&", "&amp;")
                    strString = Replace(strString, "<", "&lt;")
                    strString = Replace(strString, ">", "&gt;")
                    strDebugString = strDebugString _
                    & "<tr><td align=""left"" valign=""top"" width=""100"">" & p.Name & "</td>" _
                    & "<td align=""left"" valign=""top"">" & strString & "</td></tr>"

                End If

            Next
            strDebugString = strDebugString & "</table>"

            ' The culture lines are placed in front of the finished table.
            strDebugString = "<span class=""bold1"">Global Culture: </span><span class=""style1"">" & System.Globalization.CultureInfo.CurrentCulture.Name & "</span><br />" _
                            & "<span class=""bold1"">Global UICulture: </span><span class=""style1"">" & System.Globalization.CultureInfo.CurrentUICulture.Name & "</span><br />" _
                            & "<span class=""bold1"">Current Culture: </span><span class=""style1"">" & System.Threading.Thread.CurrentThread.CurrentCulture.Name & "</span><br />" _
                            & "<span class=""bold1"">Current UICulture: </span><span class=""style1"">" & System.Threading.Thread.CurrentThread.CurrentUICulture.Name & "</span><br /><br />" _
                            & strDebugString
            lblDebug.Text = strDebugString
        Else
            ' Without the debug label, the tab that would hold it is hidden too.
            tab1_2.Attributes.Add("style", "display: none")
        End If

        'cleanup and reset trigger fields
        hdnReload.Value = "0"
        hdnRestart.Value = ""

        ' Runs last so that binding expressions see the counts and values set above.
        Me.Page.DataBind()

    End Sub

    ''' <summary>
    ''' Runs a stored procedure with a 4-byte integer output parameter; any failure, including a
    ''' null output that CInt cannot convert, returns -1.
    ''' </summary>
    Public Function Get_WaitingEmail() As Integer


        Try
            Dim db As SqlDatabase = New SqlDatabase(strConnect)
            Dim dbCommand As System.Data.Common.DbCommand = db.GetStoredProcCommand("sp_Get_Number_Of_WaitingEmail")

            db.AddOutParameter(dbCommand, "WaitingEmail", SqlDbType.Int, 4)
            db.ExecuteNonQuery(dbCommand)

            Get_WaitingEmail = CInt(db.GetParameterValue(dbCommand, "WaitingEmail"))

            dbCommand.Dispose()
            dbCommand = Nothing

        Catch
            Get_WaitingEmail = -1
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as Get_WaitingEmail, but against the CRM connection string and its own stored
    ''' procedure.
    ''' </summary>
    Public Function Get_VCRM_WaitingEmail() As Integer

        Try
            Dim db As SqlDatabase = New SqlDatabase(oGlobalSettings.CRMDSN)
            Dim dbCommand As System.Data.Common.DbCommand = db.GetStoredProcCommand("sp_Get_Number_Of_VCRMWaitingEmail")

            db.AddOutParameter(dbCommand, "WaitingEmail", SqlDbType.Int, 4)
            db.ExecuteNonQuery(dbCommand)

            Get_VCRM_WaitingEmail = CInt(db.GetParameterValue(dbCommand, "WaitingEmail"))


            dbCommand.Dispose()
            dbCommand = Nothing

        Catch ex As Exception
            Get_VCRM_WaitingEmail = -1
        End Try
    End Function

    ''' <summary>
    ''' Returns True on failure and False on success. Application state is replaced only after the
    ''' lexicon loads, so a failed load leaves the previous entry under "sc" in place.
    ''' </summary>
    Public Function ReloadLexiconFile() As Boolean
        Dim error_bool As Boolean = False
        Try
            Dim lexFile As String = oGlobalSettings.LexiconFile
            sc = New SpellChk(lexFile)
            sc.loadLexiconFromDatabase(strConnect)

            'put it into the Application
            Application.Lock()
            Application("sc") = sc
            Application.UnLock()
        Catch ex As Exception
            error_bool = True
        End Try

        Return error_bool
    End Function

    Public Sub RestartWindowsServices()
        'set the restart flag in the service state table; the service picks it up and restarts itself.

        Dim intService As Integer = CInt(hdnRestart.Value)

        Dim strSQL As String = String.Empty

        ' Codes 1 to 3 set flags in tbl_ServiceState and codes 5 and 6 set flags in
        ' tbl_VCRMServiceState; any other code leaves strSQL empty and nothing is run.
        Select Case intService
            Case 1
                strSQL = "UPDATE tbl_ServiceState SET dalvaRiaRestart = 1 WHERE RecID = 1"
            Case 2
                strSQL = "UPDATE tbl_ServiceState SET obnoTiaRestart = 1 WHERE RecID = 1"
            Case 3
                strSQL = "UPDATE tbl_ServiceState SET belroLorSchedulerRestart = 1 WHERE RecID = 1"

            Case 5
                strSQL = "UPDATE tbl_VCRMServiceState SET velveRexMailInRestart = 1 WHERE RecID = 1"
            Case 6
                strSQL = "UPDATE tbl_VCRMServiceState SET briteLioRestart = 1 WHERE RecID = 1"
        End Select

        If strSQL <> "" Then
            ' Codes 5 and above go to the CRM connection; for example, 6 updates briteLioRestart
            ' through oGlobalSettings.CRMDSN, and 2 updates obnoTiaRestart through strConnect.
            Dim db As SqlDatabase = New SqlDatabase(If(intService >= 5, oGlobalSettings.CRMDSN, strConnect))
            db.ExecuteNonQuery(CommandType.Text, strSQL)
        End If

    End Sub

    ''' <summary>
    ''' Copies a folder into another, creating the destination if needed and overwriting same-named
    ''' files. It recurses into subfolders when copySubDirs is True, so a/x/y.png lands in
    ''' b/x/y.png; a missing source returns without error.
    ''' </summary>
    Private Sub DirectoryCopy(ByVal sourceDirName As String, ByVal destDirName As String, ByVal copySubDirs As Boolean)
        Dim dir As DirectoryInfo = New DirectoryInfo(sourceDirName)

        If dir.Exists = False Then
            Exit Sub
        End If

        ' Get the subdirectories for the specified directory.
        Dim dirs As DirectoryInfo() = dir.GetDirectories()

        ' If the destination directory doesn't exist, create it.
        If (Not Directory.Exists(destDirName)) Then
            ' CreateDirectory also builds any missing parent folders of the destination.
            Directory.CreateDirectory(destDirName)
        End If

        ' Get the files in the directory and copy them to the new location.
        Dim files As FileInfo() = dir.GetFiles()
        Dim file As FileInfo
        For Each file In files
            Dim temppath As String = Path.Combine(destDirName, file.Name)
            file.CopyTo(temppath, True)
        Next file

        ' If copying subdirectories, copy them and their contents to new location.
        If copySubDirs Then
            Dim subdir As DirectoryInfo
            For Each subdir In dirs
                Dim temppath As String = Path.Combine(destDirName, subdir.Name)
                ' The same flag is passed down, so the recursion reaches every level of the tree.
                DirectoryCopy(subdir.FullName, temppath, copySubDirs)
            Next subdir
        End If
    End Sub

End Class
