' Builds an administrator-only health report as one HTML string. Page_Load turns away anyone who
' is not an administrator and loads the system labels. On the first request it calls the three
' report sections in a fixed order, and each appends its own tables to strHealthSummary before the
' page is data-bound. The server section reads operating system, hardware, processor and disk
' details through WMI queries. The database section reads per-table space from SQL Server catalog
' views and puts chart data in a hidden field, and the application section counts records using
' label text from the loaded system labels. A separate helper runs a SQL script file, split on GO
' lines, inside one transaction and writes any error to the same string.
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.IO
Imports AlreRen.belroLor.Library
Imports AlreRen.belroLor.WorkflowEngine
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Management
Partial Public Class system_report
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the whole report as HTML. It starts empty for each page instance and every section
    ''' method only appends to it, so the call order in Page_Load is the order of the sections in
    ''' the output.
    ''' </summary>
    Public strHealthSummary As String = String.Empty
    ''' <summary>
    ''' Supplies SysLabels, which CheckApplicationUsage reads; LoadSysLabels must have run on it
    ''' first, as Page_Load does before building any section.
    ''' </summary>
    Dim oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' Read once per page instance and shared by the security check, the label loading, both
    ''' SqlDatabase objects and the script runner.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim oSecurityCheck As New SecurityCheck

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The check object needs the connection string before RunCheck is called.
        oSecurityCheck.ConnectionString = strConnect
        ' A failed check and a non-administrator both go to the same page. Response.Redirect with
        ' only a URL ends the response, so no report is built for those users.
        If oSecurityCheck.RunCheck() Then
            If Not oSecurityCheck.IsAdministrator() Then
                Response.Redirect("denied.aspx")
            End If
        Else
            Response.Redirect("denied.aspx")
        End If

        ' Get system labels
        oGlobalSettings.ConnectionString = strConnect
        ' Labels are loaded on every request, postback or not, before any section could need them.
        oGlobalSettings.LoadSysLabels()

        ' Sections are built only on the first request. A postback creates a new page instance
        ' whose strHealthSummary is empty, and nothing is appended to it.
        If Not Page.IsPostBack Then
            ' The call order fixes the section order in the output: server, then database, then
            ' application.
            GetServerSpecifications()
            GetDatabaseUsage()
            CheckApplicationUsage()
        End If

        'Databind
        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Appends one table with four blocks. Each block builds its own searcher and runs inside its
    ''' own Try, so a failed WMI query adds an error row and the later blocks still run.
    ''' </summary>
    Public Sub GetServerSpecifications()

        '/*************************************************/
        '/*** Section 1 - Get Server Hardware Details ****/

        strHealthSummary += "<p class=""bold1"">Server Specifications</p>"
        ' Every block below appends rows to this one table, which is closed only at the end of the
        ' method.
        strHealthSummary += "<table class=""datagrid"" border=""0"" cellpadding=""6"" cellspacing=""0"" width=""800"">" 'datagrid table

        Dim iNumErrors As Integer = 0

        '/* start of server info section */

        Dim mos As ManagementObjectSearcher
        Dim mo As ManagementObject
        Dim queryString = "SELECT * FROM Win32_OperatingSystem"

        ' The helper returns Nothing if the searcher cannot be built. Calling Get on it inside the
        ' Try then raises, and the error row below reports it.
        mos = ManagementObjectSearchWithNotification(Nothing, queryString)
        Try

            strHealthSummary += "<tr><td colspan=""2"" class=""datagridHeader"">Operating System Information</td></tr>"

            ' Get runs the query at this point, so WMI errors surface inside the Try; three rows
            ' are appended for each instance returned.
            For Each mo In mos.Get

                ' These three values are not passed through Clean, so a missing value leaves the
                ' cell empty.
                strHealthSummary += "<tr><td class=""datagridRow"" align=""left"" valign=""middle"">OS Name: </td><td class=""datagridRow"" align=""left"" valign=""middle"">" & mo("name") & "</td></tr>"
                strHealthSummary += "<tr><td class=""datagridAltRow"" align=""left"" valign=""middle"">OS Version: </td><td class=""datagridAltRow"" align=""left"" valign=""middle"">" & mo("version") & "</td></tr>"
                strHealthSummary += "<tr><td class=""datagridRow"" align=""left"" valign=""middle"">Computer Name: </td><td class=""datagridRow"" align=""left"" valign=""middle"">" & mo("csname") & "</td></tr>"

            Next
        Catch ex As Exception
            iNumErrors += 1
            ' Source and message of the exception are shown inside the table as one row spanning
            ' both columns.
            strHealthSummary += "<tr><td class=""datagridRow"" align=""left"" valign=""middle"" colspan=""2""><span class=""comp1"">Error Getting OS Details. <br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br /></span></td></tr>"
        End Try

        '/* start of system info section */
        queryString = "SELECT * FROM Win32_ComputerSystem"

        mos = ManagementObjectSearchWithNotification(Nothing, queryString)
        Try

            ' A blank spacer row separates this block from the previous one.
            strHealthSummary += "<tr><td colspan=""2"" class=""datagridRow""><br /></td></tr>"
            strHealthSummary += "<tr><td colspan=""2"" class=""datagridHeader"">System Hardware Information</td></tr>"

            For Each mo In mos.Get
                ' Clean puts a space in the cell when WMI returns no value.
                strHealthSummary += "<tr><td class=""datagridRow"" align=""left"" valign=""middle"">Model: </td><td class=""datagridRow"" align=""left"" valign=""middle"">" & Clean(mo("Model")) & "</td></tr>"
                strHealthSummary += "<tr><td class=""datagridAltRow"" align=""left"" valign=""middle"">Manufacturer: </td><td class=""datagridAltRow"" align=""left"" valign=""middle"">" & Clean(mo("Manufacturer")) & "</td></tr>"
                strHealthSummary += "<tr><td class=""datagridRow"" align=""left"" valign=""middle"">System Type: </td><td class=""datagridRow"" align=""left"" valign=""middle"">" & Clean(mo("SystemType")) & "</td></tr>"
                ' TotalPhysicalMemory is in bytes, and dividing by 1024 three times gives GB. For
                ' 17179869184 bytes the quotient is 16, CStr gives "16", and FormatNumber shows
                ' "16.00".
                strHealthSummary += "<tr><td class=""datagridAltRow"" align=""left"" valign=""middle"">Memory Size: </td><td class=""datagridAltRow"" align=""left"" valign=""middle"">" & FormatNumber(Decimal.Parse(CStr(((mo("TotalPhysicalMemory") / 1024) / 1024) / 1024)), 2).ToString & " GB</td></tr>"
            Next
        Catch ex As Exception
            strHealthSummary += "<tr><td class=""datagridRow"" align=""left"" valign=""middle"" colspan=""2""><span class=""comp1"">Error Getting System Details. <br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br /></span></td></tr>"
        End Try

        '/* start of processor info section */
        queryString = "SELECT * FROM Win32_Processor"

        mos = ManagementObjectSearchWithNotification(Nothing, queryString)
        Try

            strHealthSummary += "<tr><td colspan=""2"" class=""datagridRow""><br /></td></tr>"
            strHealthSummary += "<tr><td colspan=""2"" class=""datagridHeader"">Processor's Information</td></tr>"

            ' Numbers the CPU headings from 1, in the order WMI returns the instances.
            Dim x As Integer = 1
            For Each mo In mos.Get
                ' Each processor instance gets its own heading row followed by three detail rows.
                strHealthSummary += "<tr><td colspan=""2"" class=""datagridHeader"" align=""left"" valign=""middle"">CPU Information " & x.ToString & "</td></tr>"

                strHealthSummary += "<tr><td class=""datagridRow"" align=""left"" valign=""middle"">Name: </td><td class=""datagridRow"" align=""left"" valign=""middle"">" & Clean(mo("Name")) & "</td></tr>"
                strHealthSummary += "<tr><td class=""datagridAltRow"" align=""left"" valign=""middle"">Description: </td><td class=""datagridAltRow"" align=""left"" valign=""middle"">" & Clean(mo("Description")) & "</td></tr>"
                strHealthSummary += "<tr><td class=""datagridRow"" align=""left"" valign=""middle"">Manufacturer: </td><td class=""datagridRow"" align=""left"" valign=""middle"">" & Clean(mo("Manufacturer")) & "</td></tr>"
                x += 1
            Next
        Catch ex As Exception
            strHealthSummary += "<tr><td class=""datagridRow"" align=""left"" valign=""middle"" colspan=""2""><span class=""comp1"">Error Getting Processor Details. <br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br /></span></td></tr>"
        End Try

        '/* start of logical disk drive info section */
        queryString = "SELECT * FROM Win32_LogicalDisk"

        mos = ManagementObjectSearchWithNotification(Nothing, queryString)
        Try
            strHealthSummary += "<tr><td colspan=""2"" class=""datagridAltRow""><br /></td></tr>" & vbCrLf
            strHealthSummary += "<tr><td colspan=""2"" class=""datagridHeader"">Logical Disk Information</td></tr>" & vbCrLf

            For Each mo In mos.Get

                ' Only drive types 2, 3 and 4 are listed; instances of any other type add no rows.
                If (CInt(mo("DriveType")) = 2 Or CInt(mo("DriveType")) = 3 Or CInt(mo("DriveType")) = 4) Then

                    strHealthSummary += "<tr><td class=""datagridRow"" align=""left"" valign=""middle"">Name: </td><td class=""datagridRow"" align=""left"" valign=""middle"">" & Clean(mo("Name")) & "</td></tr>"
                    strHealthSummary += "<tr><td class=""datagridAltRow"" align=""left"" valign=""middle"">Volume Name: </td><td class=""datagridAltRow"" align=""left"" valign=""middle"">" & Clean(mo("VolumeName")).ToString & "</td></tr>"

                    ' Maps the numeric type to the text shown: 2 is removable, 3 is local and 4 is
                    ' network.
                    strHealthSummary += "<tr><td class=""datagridRow"" align=""left"" valign=""middle"">Drive Type: </td><td class=""datagridRow"" align=""left"" valign=""middle"">" & IIf(CInt(mo("DriveType")) = 2, "Removable Disk", IIf(CInt(mo("DriveType")) = 3, "Local Disk", IIf(CInt(mo("DriveType")) = 4, "Network Drive", "Unknown"))).ToString & "</td></tr>"
                    strHealthSummary += "<tr><td class=""datagridAltRow"" align=""left"" valign=""middle"">File System: </td><td class=""datagridAltRow"" align=""left"" valign=""middle"">" & Clean(mo("FileSystem")).ToString & "</td></tr>"
                    ' This uses the same byte-to-GB conversion as memory size. A drive with only a
                    ' few KB free gives a quotient such as 4.66E-06. Decimal.Parse is told to accept
                    ' exponent form, so such a value still parses and later drives are still
                    ' listed.
                    strHealthSummary += "<tr><td class=""datagridRow"" align=""left"" valign=""middle"">Free Space: </td><td class=""datagridRow"" align=""left"" valign=""middle"">" & FormatNumber(Decimal.Parse(CStr(((mo("FreeSpace") / 1024) / 1024) / 1024), System.Globalization.NumberStyles.Float), 2).ToString & " GB</td></tr>"
                    ' Size uses the same byte-to-GB conversion. A disk of 500107862016 bytes gives
                    ' about 465.7617, shown as "465.76 GB".
                    strHealthSummary += "<tr><td class=""datagridAltRow"" align=""left"" valign=""middle"">Size: </td><td class=""datagridAltRow"" align=""left"" valign=""middle"">" & FormatNumber(Decimal.Parse(CStr(((mo("Size") / 1024) / 1024) / 1024)), 2).ToString & " GB</td></tr>"
                    ' An empty header-styled row marks the end of one drive's block.
                    strHealthSummary += "<tr><td colspan=""2"" class=""datagridHeader""><br /></td></tr>"
                End If

            Next
        Catch ex As Exception
            iNumErrors += 1
            strHealthSummary += "<tr><td class=""datagridRow"" align=""left"" valign=""middle"" colspan=""2""><span class=""comp1"">Error Getting Logical Disk Details. <br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br /></span></td></tr>"
        End Try

        ' Closed after all four blocks, whether or not any of them failed.
        strHealthSummary += "</table>" 'end datagrid
        strHealthSummary += "<br /><br /><br />"

    End Sub

    ''' <summary>
    ''' Appends a table of user tables using more than 10 MB, largest first. When any table uses
    ''' more than 100 MB, their sizes are also stored as JSON in hdnDataSource. Any failure adds an
    ''' error row and closes the table, so the application section still renders after it.
    ''' </summary>
    Public Sub GetDatabaseUsage()

        '/*************************************************/
        '/*** Section 2 - Check Database Content Usage ****/

        strHealthSummary += "<span class=""bold1"">Database Usage Report</span>"
        strHealthSummary += "<br /><br />"

        strHealthSummary += "<table id=""divChart"" class=""datagrid"" border=""0"" cellpadding=""6"" cellspacing=""0"" width=""800"">" 'datagrid table

        strHealthSummary += "<tr><td colspan=""4"" class=""datagridHeader"">Database Usage Report > 10MB</td></tr>" & vbCrLf

        Try

            Dim dsSQLStats As New DataSet
            Dim sSQL As String = String.Empty

            ' The SqlDatabase class derives from the Database class and is used
            ' against a Microsoft SQL Server database
            Dim db As SqlDatabase = New SqlDatabase(strConnect)

            ' Pages are 8 KB, so pages / 1024.0 * 8 gives MB: 2560 used pages become 2.5 * 8 =
            ' 20.00 MB. Unused space is total pages minus used pages. Grouping by name alone
            ' sums all partitions of a table into a single row. A size above 99,999,999.99 MB does not fit decimal(10,
            ' 2), and the query then fails into the Catch below.
            sSQL = "" & _
                    "SELECT t.NAME AS TableName, " & _
                    "CONVERT(decimal(10, 2), SUM(a.used_pages / 1024.0) * 8) AS UsedSpaceMB, " & _
                    "CONVERT(decimal(10, 2), (SUM(a.total_pages / 1024.0) - SUM(a.used_pages / 1024.0)) * 8) AS UnusedSpaceMB " & _
                    "FROM sys.tables t " & _
                    "INNER JOIN sys.indexes i ON t.OBJECT_ID = i.object_id " & _
                    "INNER JOIN sys.partitions p ON i.object_id = p.OBJECT_ID AND i.index_id = p.index_id " & _
                    "INNER JOIN sys.allocation_units a ON p.partition_id = a.container_id " & _
                    "WHERE t.NAME NOT LIKE 'dt%' " & _
                    "AND t.is_ms_shipped = 0 " & _
                    "AND i.OBJECT_ID > 255 " & _
                    "Group BY t.Name " & _
                    "ORDER BY t.Name"

            ' Create a command object to execute a SQL statement
            Dim dbCommand As System.Data.Common.DbCommand = db.GetSqlStringCommand(sSQL)

            ' Use the Database object's ExecuteDataSet method to query
            dsSQLStats = db.ExecuteDataSet(dbCommand)
            dsSQLStats.Tables(0).Select("UsedSpaceMB > 10.0", "UsedSpaceMB DESC")

            ' The command is no longer needed once the DataSet is filled; all rows below are read
            ' from the DataSet.
            dbCommand.Dispose()
            dbCommand = Nothing

            ' The header row is written only after the query succeeded, so on failure the table
            ' holds just its title row and the error row.
            strHealthSummary += "<thead><tr><td class=""datagridHeader"" align=""left"" valign=""middle"">Table Name</td>"
            strHealthSummary += "<td class=""datagridHeader"" align=""left"" valign=""middle"">Used Space (MB)</td>"
            strHealthSummary += "<td class=""datagridHeader"" align=""left"" valign=""middle"">Unused Space (MB)</td></tr></thead><tbody>"
            Dim I As Integer = 0

            ' Filters and sorts in memory: only rows above 10.00 MB, biggest first. A table at
            ' exactly 10.00 MB is left out.
            Dim drsSQLStatsViaQuery() As DataRow = dsSQLStats.Tables(0).Select("UsedSpaceMB > 10.0", "UsedSpaceMB DESC")

            For I = 0 To drsSQLStatsViaQuery.Length - 1
                ' Even indexes use datagridRow and odd ones datagridRowAlt, giving striped rows
                ' that start with the plain style.
                If I Mod 2 = 0 Then
                    strHealthSummary += "<tr><td class=""datagridRow"" align=""left"" valign=""middle"">" & CStr(drsSQLStatsViaQuery(I)("TableName")) & "</td>"
                    ' FormatNumber gives two decimals with group separators, so 12345.6 is shown
                    ' as 12,345.60.
                    strHealthSummary += "<td class=""datagridRow"" align=""right"" valign=""middle"">" & FormatNumber(CDbl(drsSQLStatsViaQuery(I)("UsedSpaceMB")), 2) & "</td>"
                    strHealthSummary += "<td class=""datagridRow"" align=""right"" valign=""middle"">" & FormatNumber(CDbl(drsSQLStatsViaQuery(I)("UnusedSpaceMB")), 2) & "</td></tr>"
                Else
                    strHealthSummary += "<tr><td class=""datagridRowAlt"" align=""left"" valign=""middle"">" & CStr(drsSQLStatsViaQuery(I)("TableName")) & "</td>"
                    strHealthSummary += "<td class=""datagridRowAlt"" align=""right"" valign=""middle"">" & FormatNumber(CDbl(drsSQLStatsViaQuery(I)("UsedSpaceMB")), 2) & "</td>"
                    strHealthSummary += "<td class=""datagridRowAlt"" align=""right"" valign=""middle"">" & FormatNumber(CDbl(drsSQLStatsViaQuery(I)("UnusedSpaceMB")), 2) & "</td></tr>"
                End If
            Next

            strHealthSummary += "</tbody></table>" 'end datagrid

            ' The chart uses a higher cut-off than the table: only tables above 100 MB, in the
            ' same descending order.
            Dim drsSQLStatsForChart() As DataRow = dsSQLStats.Tables(0).Select("UsedSpaceMB > 100.0", "UsedSpaceMB DESC")
            Dim dpItem As ChartingDataPoint = Nothing
            Dim chartDataPoints = New List(Of ChartingDataPoint)
            For I = 0 To drsSQLStatsForChart.Length - 1
                dpItem = New ChartingDataPoint
                dpItem.Label = CStr(drsSQLStatsForChart(I)("TableName"))
                ' Rounds through text to two decimals. A value of 1234.50 becomes "1,234.50", and
                ' CDbl reads that back as 1234.5 using the current culture's separators.
                dpItem.Value = CDbl(FormatNumber(CDbl(drsSQLStatsForChart(I)("UsedSpaceMB")), 2))
                chartDataPoints.Add(dpItem)
            Next

            ' dpItem is the last point built, so it is set whenever the list has items. With no
            ' table over 100 MB, the hidden field is not assigned.
            If chartDataPoints.Count > 0 Then
                hdnDataSource.Value = dpItem.SerializeToJsonString(chartDataPoints)
            End If

            ' The chart container is emitted even when no chart data was produced.
            strHealthSummary += "<div id=""wijpiechart"" style=""width: 800px; min-height: 300px;""></div>"
        Catch ex As Exception
            ' The error row spans two columns. The table is closed here because the normal close
            ' is not reached when the failure comes before it.
            strHealthSummary += "<tr><td Class=""datagridRow"" align=""left"" valign=""middle"" colspan=""2""><span Class=""comp1"">Error Generating Database Usage Report. <br />Source: " & ex.Source & "<br />Error: " & ex.Message & "<br /></span></td></tr>"
            strHealthSummary += "</table>" 'end datagrid
        End Try

        strHealthSummary += "<br /><br /><br />"

    End Sub

    ''' <summary>
    ''' Appends one table of record counts. Nothing here catches exceptions, so a database error
    ''' raises out of Page_Load instead of becoming an error row. The label parameters come from
    ''' SysLabels, so LoadSysLabels must have run first.
    ''' </summary>
    Public Sub CheckApplicationUsage()

        '/*************************************************/
        '/*** Section 3 - Check Application Content Usage */

        strHealthSummary += "<br /><br /><br />" & vbCrLf
        strHealthSummary += "<span class=""bold1"">Application Usage Report</span>" & vbCrLf
        strHealthSummary += "<br /><br />" & vbCrLf

        Dim strSQL As String = String.Empty

        ' The SqlDatabase class derives from the Database class and is used
        ' against a Microsoft SQL Server database
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        ' UNION ALL keeps every row, so two SysLabels that resolve to the same text still give
        ' one row each. There is no ORDER BY, so row
        ' order is not fixed. The unfiltered counts include the rows also counted by the status 9
        ' lines. Rows with a NULL AssetTypeID fail NOT IN and appear in none of the asset counts.
        strSQL = _
            "SELECT 'No. of Active System Users' As CountLabel, " & _
                    "Count(*) As NumRec " & _
            "FROM tbl_Users " & _
            "WHERE (Archived IS NULL OR Archived = 0) " & _
            "UNION ALL " & _
            "SELECT 'No. of ' + @SysLabel21 As CountLabel, " & _
                    "Count(*) As NumRec " & _
            "FROM tbl_Calls " & _
            "UNION ALL " & _
            "SELECT 'No. of ' + @SysLabel21 + ' (Archived)' As CountLabel, " & _
                    "Count(*) As NumRec " & _
            "FROM tbl_Calls " & _
            "WHERE CallStatusID = 9 " & _
            "UNION ALL " & _
            "SELECT 'No. of ' + @SysLabel1 + ' Audits' As CountLabel, " & _
                    "Count(*) As NumRec " & _
            "FROM tbl_CallAudit " & _
            "UNION ALL " & _
            "SELECT 'No. of ' + @SysLabel1 + ' Attachments' As CountLabel, " & _
                    "Count(*) As NumRec " & _
            "FROM tbl_CallAuditAttach " & _
            "UNION ALL " & _
            "SELECT 'No. of ' + @SysLabel36 As CountLabel, " & _
                    "Count(*) As NumRec " & _
            "FROM tbl_Problems " & _
            "UNION ALL " & _
            "SELECT 'No. of ' + @SysLabel36 + ' (Archived)' As CountLabel, " & _
                    "Count(*) As NumRec " & _
            "FROM tbl_Problems " & _
            "WHERE ProblemStatusID = 9 " & _
            "UNION ALL " & _
            "SELECT 'No. of ' + @SysLabel33 + ' Audits' As CountLabel, " & _
                    "Count(*) As NumRec " & _
            "FROM tbl_ProblemAudit " & _
            "UNION ALL " & _
            "SELECT 'No. of ' + @SysLabel33 + ' Audit Attachments' As CountLabel, " & _
                    "Count(*) As NumRec " & _
            "FROM tbl_ProblemAuditAttach " & _
            "UNION ALL " & _
            "SELECT 'No. of ' + @SysLabel44 As CountLabel, " & _
                    "Count(*) As NumRec " & _
            "FROM tbl_ChangeRequests " & _
            "UNION ALL " & _
            "SELECT 'No. of ' + @SysLabel44 + ' (Archived)' As CountLabel, " & _
                    "Count(*) As NumRec " & _
            "FROM tbl_ChangeRequests " & _
            "WHERE ChangeRequestStatusID = 9 " & _
            "UNION ALL " & _
            "SELECT 'No. of ' + @SysLabel41 + ' Audits' As CountLabel, " & _
                    "Count(*) As NumRec " & _
            "FROM tbl_ChangeRequestAudit " & _
            "UNION ALL " & _
            "SELECT 'No. of ' + @SysLabel41 + ' Audit Attachments' As CountLabel, " & _
                    "Count(*) As NumRec " & _
            "FROM tbl_ChangeRequestAuditAttach " & _
            "UNION ALL " & _
            "SELECT 'No. of Contacts' As CountLabel, " & _
                    "Count(*) As NumRec " & _
            "FROM tbl_VCRMContact " & _
            "UNION ALL " & _
            "SELECT 'No. of Servers (versaAssetsAgent)' As CountLabel, " & _
                   "Count(*) As NumRec " & _
           "FROM tbl_VersaAssets " & _
           "WHERE AssetTypeID IN (-31) " & _
           "UNION ALL " & _
           "SELECT 'No. of Workstations (versaAssetsAgent)' As CountLabel, " & _
                  "Count(*) As NumRec " & _
          "FROM tbl_VersaAssets " & _
          "WHERE AssetTypeID IN (-32) " & _
          "UNION ALL " & _
          "SELECT 'No. of Softwares (versaAssetsAgent)' As CountLabel, " & _
                 "Count(*) As NumRec " & _
         "FROM tbl_VersaAssets " & _
         "WHERE AssetTypeID IN (-33) " & _
         "UNION ALL " & _
         "SELECT 'No. of Other Assets' As CountLabel, " & _
                "Count(*) As NumRec " & _
        "FROM tbl_VersaAssets " & _
        "WHERE AssetTypeID NOT IN (-31, -32, -33) "

            Dim dbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
            ' Appending an empty string turns a missing label into "" rather than a null
            ' parameter. In SQL, 'No. of ' + NULL would give a NULL CountLabel, and CStr cannot
            ' convert that below.
            db.AddInParameter(dbCommand, "@SysLabel1", DbType.String, oGlobalSettings.SysLabels("SysLabel1") & "")
            db.AddInParameter(dbCommand, "@SysLabel21", DbType.String, oGlobalSettings.SysLabels("SysLabel21") & "")
            db.AddInParameter(dbCommand, "@SysLabel33", DbType.String, oGlobalSettings.SysLabels("SysLabel33") & "")
            db.AddInParameter(dbCommand, "@SysLabel36", DbType.String, oGlobalSettings.SysLabels("SysLabel36") & "")
            db.AddInParameter(dbCommand, "@SysLabel41", DbType.String, oGlobalSettings.SysLabels("SysLabel41") & "")
            db.AddInParameter(dbCommand, "@SysLabel44", DbType.String, oGlobalSettings.SysLabels("SysLabel44") & "")

            Dim ds As New DataSet

            ds = db.ExecuteDataSet(dbCommand)
            ' Each UNION ALL branch is a COUNT with no GROUP BY and gives exactly one row, 18 in
            ' all.
            If ds.Tables(0).Rows.Count > 0 Then
                strHealthSummary += "<table class=""datagrid"" border=""0"" cellpadding=""6"" cellspacing=""0"" width=""800"">" & vbCrLf
                strHealthSummary += "<tr><td class=""datagridHeader"" align=""left"" valign=""middle"" nowrap=""nowrap"">Count Type: </td><td class=""datagridHeader"" align=""left"" valign=""middle"">Count</td></tr>" & vbCrLf
                For X = 0 To ds.Tables(0).Rows.Count - 1
                    If X Mod 2 = 0 Then
                        ' The format adds group separators and keeps a single 0 for an empty
                        ' table, so 1234567 is shown as 1,234,567.
                        strHealthSummary += "<tr><td class=""datagridRow"" align=""left"" valign=""middle"" nowrap=""nowrap"">" & CStr(ds.Tables(0).Rows(X)("CountLabel")) & ": </td><td class=""datagridRow"" align=""right"" valign=""middle"">" & Format(CInt(ds.Tables(0).Rows(X)("NumRec")), "###,###,###,##0") & "</td></tr>" & vbCrLf
                    Else
                        strHealthSummary += "<tr><td class=""datagridAltRow"" align=""left"" valign=""middle"" nowrap=""nowrap"">" & CStr(ds.Tables(0).Rows(X)("CountLabel")) & ": </td><td class=""datagridAltRow"" align=""right"" valign=""middle"">" & Format(CInt(ds.Tables(0).Rows(X)("NumRec")), "###,###,###,##0") & "</td></tr>" & vbCrLf
                    End If
                Next
                strHealthSummary += "</table>" & vbCrLf
            End If

            strHealthSummary += "<br /><br /><br />" & vbCrLf

    End Sub

    ''' <summary>
    ''' Returns a searcher for the query. It uses the local machine's default WMI namespace when
    ''' scope is Nothing, or the given scope otherwise. If construction throws, the exception is
    ''' discarded and Nothing is returned. Building the searcher does not run the query; that
    ''' happens when the caller calls Get.
    ''' </summary>
    Private Function ManagementObjectSearchWithNotification(ByVal scope As System.Management.ManagementScope, ByVal queryString As String) As ManagementObjectSearcher

        ManagementObjectSearchWithNotification = Nothing

        Try
            If scope Is Nothing Then
                ManagementObjectSearchWithNotification = New System.Management.ManagementObjectSearcher(queryString)
            Else
                Dim Query As New System.Management.ObjectQuery(queryString)
                ManagementObjectSearchWithNotification = New System.Management.ManagementObjectSearcher(scope, Query)
            End If
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Returns a single space for Nothing or an empty string, and the input otherwise. WMI values
    ''' arrive as Object and are converted to String on the call.
    ''' </summary>
    Private Function Clean(ByVal s As String) As String
        Return IIf(s Is Nothing OrElse s = String.Empty, " ", s)
    End Function

    ''' <summary>
    ''' Runs a T-SQL script file as batches split on GO lines, all in one transaction. Returns True
    ''' when every non-empty batch succeeds and the transaction is committed. On the first failing
    ''' batch it writes the error to strHealthSummary, rolls back, closes the connection and returns
    ''' False. Errors opening the file or the connection are not caught here.
    ''' </summary>
    Private Function ExecuteSQLScript(ByVal script As String) As Boolean

        ' A SQL script file could contain sql statements such as:
        ' USE [master]
        ' GO
        ' EXEC master.sys.sp_droplinkedsrvlogin @rmtsrvname=N'abc', @locallogin=N'xyz'
        ' GO

        Dim ret As Boolean = True

        ' read the entire Transact-SQL script file into a string
        ' specifying FileMode.Open and FileAccess.Read
        Dim file As New FileStream(script, FileMode.Open, FileAccess.Read)

        ' pass the FileStream object to a StreamReader
        Dim reader As New StreamReader(file)

        ' Set the position to the beginning of the stream
        reader.BaseStream.Seek(0, SeekOrigin.Begin)

        ' Read the whole file
        Dim text As String = reader.ReadToEnd()
        ' The whole text is read before any SQL runs, so the file is closed before the connection
        ' opens.
        reader.Close()
        file.Close()

        ' Multiline makes ^ match at every line start, so any line beginning with the upper-case
        ' word "GO" splits the script; words that merely start with GO do not. Lower-case "go" does not
        ' split.
        Dim reg As New System.Text.RegularExpressions.Regex("^GO\b", RegexOptions.Multiline)

        ' For the text "USE x", newline, "GO", newline, "SELECT 1", the split gives "USE x" plus a
        ' newline, and a newline plus "SELECT 1". The GO itself is dropped, and anything after GO
        ' on the same line starts the next piece.
        Dim commands() As String = reg.Split(text)

        Dim sqlcon As New SqlConnection(strConnect)
        Dim sqlcmd As New SqlCommand
        sqlcmd.Connection = sqlcon

        ' The connection must be open before BeginTransaction is called.
        sqlcon.Open()

        ' Every batch runs on this one transaction, so a later failure also undoes the earlier
        ' batches.
        Dim trans As SqlTransaction = sqlcon.BeginTransaction
        sqlcmd.Transaction = trans

        For i As Integer = 0 To commands.Length - 1

            ' Empty pieces, such as the one before a GO on the first line, are skipped; pieces of
            ' only whitespace are still sent.
            If commands(i).Length > 0 Then
                Try
                    sqlcmd.CommandText = commands(i)
                    sqlcmd.ExecuteNonQuery()
                Catch ex As Exception
                    ret = False
                    ' This message uses line breaks, not HTML tags as the report sections do.
                    strHealthSummary += "Error executing SQL script. " & vbCrLf & "Source: " & ex.Source & vbCrLf & " Error: " & ex.Message & vbCrLf
                    trans.Rollback()
                    sqlcon.Close()
                    Exit For
                End Try
            End If

        Next

        ' Commit and close happen only when no batch failed, because the failure path has already
        ' rolled back and closed.
        If ret = True Then
            trans.Commit()
            sqlcon.Close()
        End If

        Return ret

    End Function

End Class
