' Lets a signed-in user keep a personal list of saved report shortcuts and web links, stored
' together as one XML string in the Customisation column of that user's tbl_Users row. Every
' request first runs the security check and redirects to denied.aspx if it fails. The first load
' fills the report list, the date offset lists and the script array literals. On postback, hidden
' fields choose whether a report or link is added or removed; each of those reads the XML, edits
' it with XmlDocument and writes the whole string back. LoadMyReports then reads the XML into
' strMyCustomisation, which LoadMyLinks reuses, so it must run first; both feed grids whose
' RowDataBound handlers add remove buttons and tooltips.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System
Imports System.Configuration
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Xml
Imports AlreRen.belroLor.Library
Imports System.Web.UI.DataVisualization.Charting

Public Class user_custom_settings
    Inherits System.Web.UI.Page

    Dim strConnect As String = ConfigurationManager.ConnectionStrings("SqlServerConnectionString").ConnectionString
    Dim oSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Filled only by LoadMyReports and read by LoadMyLinks in the same request; it stays empty
    ''' when the user row is missing or its Customisation is NULL.
    ''' </summary>
    Dim strMyCustomisation As String = String.Empty
    Public oGlobalSettings As New GlobalSettings

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        oSecurityCheck.ConnectionString = strConnect
        ' The check runs before any other work, so no database read or write below happens for a
        ' user who fails it.
        If oSecurityCheck.RunCheck = False Then Response.Redirect("denied.aspx")
        If Page.IsPostBack = False Then

            ' These three run only on the first load. Postbacks keep whatever the controls already
            ' hold and never rebuild them.
            Call Set_Reports()
            Call Set_DateValues()
            Call PopulateSRSProperties()

        Else

            ' A non-empty hdnParameters means a report is being saved. After Add_Report the form
            ' fields go back to their defaults, with 0 in both date lists, and the tab value is
            ' set to "2".
            If hdnParameters.Value <> "" Then
                Call Add_Report() : hdnParameters.Value = "" : hdnReportName.Value = "" : txtReportTitle.Value = ""
                lstReportTarget.SelectedIndex = 0 : lstReport.Value = 0
                lstStartDateValues.Value = 0 : lstEndDateValues.Value = 0 : txtFreeText.Value = ""
                hdnTabID.Value = "2"
            End If
            If txtTitle.Value <> "" And txtURL.Value <> "" Then Call Add_Link() : txtTitle.Value = "" : txtURL.Value = "http://" : hdnTabID.Value = "1"
            ' Because of the ElseIf, at most one removal happens per postback, and a link removal
            ' wins over a report removal.
            If hdnRemLink.Value <> "" Then
                Call Remove_Link() : hdnRemLink.Value = "" : hdnTabID.Value = "1"
            ElseIf hdnRemReport.Value <> "" Then
                Call Remove_Report() : hdnRemReport.Value = "" : hdnTabID.Value = "2"
            End If

        End If

        ' These run on every request, after any add or remove, so the grids show the XML as it was
        ' just saved.
        Call LoadMyReports()
        Call LoadMyLinks()
        Me.Page.DataBind()

    End Sub

    ''' <summary>
    ''' Appends one Report element to the user's XML and saves it. The dropdown value
    ''' "ReportID,TypeID" supplies the id and typeid attributes, and hdnParameters is appended to
    ''' the stored URL.
    ''' </summary>
    Public Sub Add_Report()

        Dim strXML As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim db As New SqlDatabase(strConnect)

        strSQL = "SELECT Customisation FROM tbl_Users WHERE UserID = " & oSecurityCheck.UserID.ToString
        Dim dtrSiteText As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        If dtrSiteText.Read Then
            If IsDBNull(dtrSiteText.Item("Customisation")) = False Then strXML = dtrSiteText.Item("Customisation")
        End If
        dtrSiteText.Close() : dtrSiteText = Nothing
        ' A missing or NULL value gets an empty skeleton, so the MyReports container looked up
        ' below always exists.
        If strXML = "" Then strXML = "<Customisation><MyLinks /><MyReports /></Customisation>"

        'Create new XML Document from string.
        Dim oXML As New XmlDocument : oXML.LoadXml(strXML)

        'Create elements, set values
        Dim oAttribute As XmlAttribute = oXML.CreateAttribute("name") : oAttribute.Value = hdnReportName.Value
        ' The value has the form built in Set_Reports. For example, "42,-99" gives arrReport(0) =
        ' "42" and arrReport(1) = "-99".
        Dim arrReport() As String = lstReport.Value.Split(",")
        Dim oNode As XmlNode = oXML.CreateElement("Report")

        ' TypeID -99 marks report builder entries, from the second query in Set_Reports. "42,-99"
        ' with parameters "a=1" stores
        ' "modules/versaReportBuilder/versaReportBuilder.aspx?print=1&reportid=42&a=1", while
        ' "5,1" stores "reporting_dashboard.aspx?reportid=5&a=1".
        If arrReport(1) = "-99" Then
            oNode.InnerText = "modules/versaReportBuilder/versaReportBuilder.aspx?print=1&reportid=" & arrReport(0) & "&" & hdnParameters.Value
        Else
            oNode.InnerText = "reporting_dashboard.aspx?reportid=" & arrReport(0) & "&" & hdnParameters.Value
        End If


        ' Attaches the name attribute that was created from hdnReportName before the element
        ' existed.
        oNode.Attributes.Append(oAttribute)

        oAttribute = oXML.CreateAttribute("id") : oAttribute.Value = arrReport(0)
        oNode.Attributes.Append(oAttribute)
        oAttribute = oXML.CreateAttribute("typeid") : oAttribute.Value = arrReport(1)
        oNode.Attributes.Append(oAttribute)
        oAttribute = oXML.CreateAttribute("title") : oAttribute.Value = txtReportTitle.Value
        oNode.Attributes.Append(oAttribute)
        oAttribute = oXML.CreateAttribute("target") : oAttribute.Value = lstReportTarget.Value
        oNode.Attributes.Append(oAttribute)

        ' New reports go at the end of the first MyReports element. Grid rows therefore follow
        ' document order, which the index-based removal relies on.
        oXML.GetElementsByTagName("MyReports")(0).AppendChild(oNode)

        strXML = oXML.OuterXml
        ' The XML travels as a parameter, so its quotes and markup reach the column unchanged.
        strSQL = "UPDATE tbl_Users SET Customisation = @Customisation WHERE UserID = " & oSecurityCheck.UserID.ToString
        Dim oCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(oCommand, "@Customisation", DbType.String, strXML)
        db.ExecuteNonQuery(oCommand)
        db = Nothing
    End Sub

    ''' <summary>
    ''' Removes the Report element at the zero-based position given by hdnRemReport. Positions count
    ''' Report elements in document order, the same order LoadMyReports uses to add grid rows.
    ''' </summary>
    Public Sub Remove_Report()
        ' Non-numeric input does nothing. An index past the last report leaves the loop without a
        ' removal, and the unchanged XML is written back.
        If IsNumeric(hdnRemReport.Value) Then
            Dim intRowToDelete As Integer = CInt(hdnRemReport.Value)
            Dim strXML As String = String.Empty
            Dim strSQL As String = String.Empty
            Dim db As New SqlDatabase(strConnect)

            strSQL = "SELECT Customisation FROM tbl_Users WHERE UserID = " & oSecurityCheck.UserID.ToString
            Dim dtrSiteText As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
            If dtrSiteText.Read Then
                If IsDBNull(dtrSiteText.Item("Customisation")) = False Then strXML = dtrSiteText.Item("Customisation")
            End If
            dtrSiteText.Close() : dtrSiteText = Nothing

            'Create new XML Document from string.
            If strXML <> "" Then
                Dim oXML As New XmlDocument : oXML.LoadXml(strXML)
                Dim oNodes As XmlNodeList = oXML.GetElementsByTagName("Report")
                Dim oNode As XmlNode

                Dim i As Integer = 0
                For Each oNode In oNodes
                    If intRowToDelete = i Then
                        oNode.ParentNode.RemoveChild(oNode)
                        ' Leaving the loop right after RemoveChild avoids further iteration over
                        ' the node list, which changes as soon as the node is removed.
                        Exit For
                    End If
                    i = i + 1
                Next

                strXML = oXML.OuterXml
                strSQL = "UPDATE tbl_Users SET Customisation = @Customisation WHERE UserID = " & oSecurityCheck.UserID.ToString
                Dim oCommand As DbCommand = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(oCommand, "@Customisation", DbType.String, strXML)
                db.ExecuteNonQuery(oCommand)
                db = Nothing
            End If

        End If

    End Sub

    ''' <summary>
    ''' Loads the user's XML into strMyCustomisation and binds one grid row per Report element, with
    ''' a Name column and a Parameters column.
    ''' </summary>
    Public Sub LoadMyReports()

        Dim strSQL As String = String.Empty
        Dim db As New SqlDatabase(strConnect)

        strSQL = "SELECT Customisation FROM tbl_Users WHERE UserID = " & oSecurityCheck.UserID.ToString
        Dim dtrSiteText As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        If dtrSiteText.Read Then
            If IsDBNull(dtrSiteText.Item("Customisation")) = False Then strMyCustomisation = dtrSiteText.Item("Customisation")
        End If
        dtrSiteText.Close() : dtrSiteText = Nothing

        If strMyCustomisation <> "" Then

            Dim dtBinding As New DataTable : dtBinding.Columns.Add("Name") : dtBinding.Columns.Add("Parameters")

            Dim oXML As New XmlDocument : oXML.LoadXml(strMyCustomisation)
            Dim oNodes As XmlNodeList = oXML.GetElementsByTagName("Report")
            Dim oNode As XmlNode, strTitle As String = String.Empty
            For Each oNode In oNodes
                ' The title attribute is shown when present. Otherwise the name attribute is used.
                If IsNothing(oNode.Attributes.GetNamedItem("title")) Then strTitle = oNode.Attributes.GetNamedItem("name").InnerText Else strTitle = oNode.Attributes.GetNamedItem("title").InnerText

                ' InnerXml returns the stored URL with & escaped as &amp;, and Bound_MyReports
                ' undoes this. Stripping the page prefix, compared case-insensitively, turns
                ' "reporting_dashboard.aspx?reportid=5&amp;a=1" into "reportid=5&amp;a=1".
                If InStr(oNode.InnerXml, "reporting_dashboard.aspx", CompareMethod.Text) > 0 Then
                    dtBinding.Rows.Add(strTitle, Replace(oNode.InnerXml, "reporting_dashboard.aspx?", "", Compare:=CompareMethod.Text))
                Else
                    ' For builder entries only the part up to "print=1" is removed, so the result
                    ' starts with "&amp;reportid=…". The empty leading piece is skipped later
                    ' because it has no "=".
                    dtBinding.Rows.Add(strTitle, Replace(oNode.InnerXml, "modules/versaReportBuilder/versaReportBuilder.aspx?print=1", "", Compare:=CompareMethod.Text))
                End If

            Next

            gvMyReports.DataSource = dtBinding.DefaultView : gvMyReports.DataBind()

        End If

    End Sub

    ''' <summary>
    ''' Appends one Link element to the user's XML and saves it. The title goes in an attribute, the
    ''' URL is the element content, and the target comes from lstTarget.
    ''' </summary>
    Public Sub Add_Link()

        Dim oUtils As New utils1
        Dim strXML As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim db As New SqlDatabase(strConnect)

        strSQL = "SELECT Customisation FROM tbl_Users WHERE UserID = " & oSecurityCheck.UserID.ToString
        Dim dtrSiteText As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        If dtrSiteText.Read Then
            If IsDBNull(dtrSiteText.Item("Customisation")) = False Then strXML = dtrSiteText.Item("Customisation")
        End If
        dtrSiteText.Close() : dtrSiteText = Nothing
        ' Same empty skeleton as in Add_Report, so the MyLinks container always exists.
        If strXML = "" Then strXML = "<Customisation><MyLinks /><MyReports /></Customisation>"

        'Create new XML Document from string.
        Dim oXML As New XmlDocument : oXML.LoadXml(strXML)

        'Create elements, set values
        Dim oAttribute As XmlAttribute = oXML.CreateAttribute("title") : oAttribute.Value = oUtils.ConvertToSpecialChars(txtTitle.Value)
        ' The converted URL is assigned as InnerXml, so it is parsed as markup rather than stored
        ' as plain text. LoadMyLinks reads it back with InnerXml in the same form.
        Dim oNode As XmlNode = oXML.CreateElement("Link") : oNode.InnerXml = oUtils.ConvertToSpecialChars(txtURL.Value)
        oNode.Attributes.Append(oAttribute)
        oAttribute = oXML.CreateAttribute("target") : oAttribute.Value = lstTarget.Value : oNode.Attributes.Append(oAttribute)

        ' Links are appended at the end of the first MyLinks element, which keeps grid row order
        ' equal to document order.
        oXML.GetElementsByTagName("MyLinks")(0).AppendChild(oNode)

        strXML = oXML.OuterXml
        strSQL = "UPDATE tbl_Users SET Customisation = @Customisation WHERE UserID = " & oSecurityCheck.UserID.ToString
        Dim oCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(oCommand, "@Customisation", DbType.String, strXML)
        db.ExecuteNonQuery(oCommand)

    End Sub

    ''' <summary>
    ''' Mirrors Remove_Report for Link elements and is driven by hdnRemLink. The index is the
    ''' zero-based position among Link elements, matching the row order in LoadMyLinks.
    ''' </summary>
    Public Sub Remove_Link()
        If IsNumeric(hdnRemLink.Value) Then
            Dim intRowToDelete As Integer = CInt(hdnRemLink.Value)
            Dim strXML As String = String.Empty
            Dim strSQL As String = String.Empty
            Dim db As New SqlDatabase(strConnect)

            strSQL = "SELECT Customisation FROM tbl_Users WHERE UserID = " & oSecurityCheck.UserID.ToString
            Dim dtrSiteText As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
            If dtrSiteText.Read Then
                If IsDBNull(dtrSiteText.Item("Customisation")) = False Then strXML = dtrSiteText.Item("Customisation")
            End If
            dtrSiteText.Close() : dtrSiteText = Nothing

            'Create new XML Document from string.
            If strXML <> "" Then
                Dim oXML As New XmlDocument : oXML.LoadXml(strXML)
                Dim oNodes As XmlNodeList = oXML.GetElementsByTagName("Link")
                Dim oNode As XmlNode

                Dim i As Integer = 0
                For Each oNode In oNodes
                    If intRowToDelete = i Then
                        oNode.ParentNode.RemoveChild(oNode)
                        ' Stops right after removing the node, for the same reason as in
                        ' Remove_Report.
                        Exit For
                    End If
                    i = i + 1
                Next

                strXML = oXML.OuterXml
                strSQL = "UPDATE tbl_Users SET Customisation = @Customisation WHERE UserID = " & oSecurityCheck.UserID.ToString
                Dim oCommand As DbCommand = db.GetSqlStringCommand(strSQL)
                db.AddInParameter(oCommand, "@Customisation", DbType.String, strXML)
                db.ExecuteNonQuery(oCommand)
                db = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does no database read of its own and depends on LoadMyReports having filled
    ''' strMyCustomisation earlier in the request. Each Link is expected to carry a title attribute,
    ''' which Add_Link always writes.
    ''' </summary>
    Public Sub LoadMyLinks()

        If strMyCustomisation <> "" Then

            Dim dtBinding As New DataTable : dtBinding.Columns.Add("Title") : dtBinding.Columns.Add("URL")

            Dim oXML As New XmlDocument : oXML.LoadXml(strMyCustomisation)
            Dim oNodes As XmlNodeList = oXML.GetElementsByTagName("Link")
            Dim oNode As XmlNode
            For Each oNode In oNodes
                dtBinding.Rows.Add(oNode.Attributes.GetNamedItem("title").InnerText, oNode.InnerXml)
            Next

            gvMyLinks.DataSource = dtBinding.DefaultView : gvMyLinks.DataBind()

        End If

    End Sub

    ''' <summary>
    ''' Fills the report dropdown with "ReportID,TypeID" values. A NULL ReportTypeID becomes 1.
    ''' Non-administrators see only reports with Security = 2 and only builder reports they created
    ''' themselves.
    ''' </summary>
    Public Sub Set_Reports()
        Dim strSQL As String = String.Empty
        Dim db As New SqlDatabase(strConnect)
        strSQL = "SELECT CAST(ReportID As Varchar) + ',' + CAST(CASE WHEN ReportTypeID IS NULL THEN 1 ELSE ReportTypeID END As Varchar) As Value, ReportName As Text FROM tbl_Reports " & _
                 " WHERE Status = 1 "
        If oSecurityCheck.IsAdministrator = False Then strSQL += " AND Security = 2 "
        ' Builder reports all get type -99 and a " (RB Report)" suffix. This is the marker
        ' Add_Report tests.
        strSQL += "UNION SELECT CAST(ReportID As Varchar) + ',-99' As Value, CAST(ReportName + ' (RB Report)' As Varchar(max)) As Text FROM tbl_versaReports "
        If oSecurityCheck.IsAdministrator = False Then strSQL += "WHERE CreatedBy = " & oSecurityCheck.UserID.ToString

        ' The placeholder row has value "0" with no comma, unlike every other option.
        strSQL += "UNION Select '0' As Value, ' { Select Below } ' As Text ORDER BY ReportName"


        Dim dsData As New DataSet : dsData = db.ExecuteDataSet(CommandType.Text, strSQL)

        lstReport.DataSource = dsData.Tables(0).DefaultView
        lstReport.DataTextField = "Text"
        lstReport.DataValueField = "Value"
        lstReport.DataBind()

    End Sub

    ''' <summary>
    ''' Adds the 25 offsets -12 to 12 to both date lists, each with the same text and value, and
    ''' selects 0 in both.
    ''' </summary>
    Public Sub Set_DateValues()

        Dim intCount As Integer = 0
        For intCount = -12 To 12
            lstStartDateValues.Items.Add(New ListItem(intCount, intCount)) : lstEndDateValues.Items.Add(New ListItem(intCount, intCount))
        Next
        lstStartDateValues.Value = 0 : lstEndDateValues.Value = 0

    End Sub

    ''' <summary>
    ''' Writes JavaScript array literals into four literal controls as text for client script. Each
    ''' entry is a "key:text" string. The property arrays pair numeric keys with labels, and the
    ''' lookup arrays pair the same keys with SQL that returns [Key] and [Value] columns.
    ''' </summary>
    Public Sub PopulateSRSProperties()

        ' Keys 5, 6, 7 and 9 use fixed labels. The other keys take their text from
        ' GlobalSettings.SysLabels.
        ltrSRSProperties.Text = "new Array('1:" & oGlobalSettings.SysLabels("SysLabel8") & "', '2:" & oGlobalSettings.SysLabels("SysLabel9") & "', '3:" & oGlobalSettings.SysLabels("SysLabel10") & "', '4:" & oGlobalSettings.SysLabels("SysLabel4") & "', '5:Status', '6:Received By', '7:Urgency', '9:Risk', '11:" & oGlobalSettings.SysLabels("SysLabel11") & "', "
        ltrSRSProperties.Text &= "'13:" & oGlobalSettings.SysLabels("SysLabel12") & "', '15:" & oGlobalSettings.SysLabels("SysLabel13") & "', '17:" & oGlobalSettings.SysLabels("SysLabel14") & "', '8:" & oGlobalSettings.SysLabels("SysLabel46") & "', '10:" & oGlobalSettings.SysLabels("SysLabel47") & "', "
        ltrSRSProperties.Text &= "'12:" & oGlobalSettings.SysLabels("SysLabel48") & "', '14:" & oGlobalSettings.SysLabels("SysLabel49") & "', '16:" & oGlobalSettings.SysLabels("SysLabel50") & "', '18:" & oGlobalSettings.SysLabels("SysLabel51") & "')"

        ' The keys match those in ltrSRSProperties, 1 to 18. Quotes inside the SQL are written as
        ' \' so they survive inside the single-quoted JavaScript strings. Most queries add a 0 row
        ' labelled "{ Any }".
        ltrSRSLookupQueries.Text = "new Array('1:SELECT QueueID AS [Key], QueueName AS [Value] FROM tbl_Queues ORDER BY QueueName', '2:SELECT GroupID AS [Key], GroupName AS [Value] FROM tbl_Groups UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', "
        ltrSRSLookupQueries.Text &= "'3:SELECT DISTINCT UserID AS [Key], FirstName + \' \' + LastName AS [Value] FROM tbl_Users UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value] DESC', '4:SELECT CallTypeID AS [Key], CallTypeTitle AS [Value] FROM tbl_CallType UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', "
        ltrSRSLookupQueries.Text &= "'5:SELECT CallStatusID AS [Key], CallStatusTitle AS [Value] FROM tbl_CallStatus UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', '6:SELECT ReceivedByID AS [Key], ReceivedByTitle AS [Value] FROM tbl_ReceivedBy UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', "
        ltrSRSLookupQueries.Text &= "'7:SELECT UrgencyID AS [Key], Urgency AS [Value] FROM tbl_Urgency UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', '9:SELECT RiskID AS [Key], Risk AS [Value] FROM tbl_Risk UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', "
        ltrSRSLookupQueries.Text &= "'11:SELECT PriorityID AS [Key], PriorityID AS [Value] FROM tbl_Priority UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', '13:SELECT PrimaryKeyID AS [Key], PrimaryKey AS [Value] FROM tbl_PrimaryKeys UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', "
        ltrSRSLookupQueries.Text &= "'15:SELECT SecondaryKeyID AS [Key], SecondaryKey AS [Value] FROM tbl_SecondaryKeys UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', '17:SELECT TertiaryKeyID AS [Key], TertiaryKey AS [Value] FROM tbl_TertiaryKeys UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', "
        ltrSRSLookupQueries.Text &= "'8:SELECT ProductTypeID AS [Key], ProductType AS [Value] FROM tbl_ProductType UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', '10:SELECT ProductID AS [Key], Product AS [Value] FROM tbl_Product UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', "
        ltrSRSLookupQueries.Text &= "'12:SELECT ImpactID AS [Key], Impact AS [Value] FROM tbl_Impact UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', '14:SELECT ServiceAreaID AS [Key], ServiceArea AS [Value] FROM tbl_ServiceArea UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', "
        ltrSRSLookupQueries.Text &= "'16:SELECT SymptomCodeID AS [Key], SymptomCode AS [Value] FROM tbl_SymptomCode UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', '18:SELECT CauseCodeID AS [Key], CauseCode AS [Value] FROM tbl_CauseCode UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]')"


        ltrCRMProperties.Text = "new Array('1:" & oGlobalSettings.SysLabels("SysLabel108") & "', '2:" & oGlobalSettings.SysLabels("SysLabel109") & "', '3:" & oGlobalSettings.SysLabels("SysLabel101") & "', '4:" & oGlobalSettings.SysLabels("SysLabel103") & "', '5:" & oGlobalSettings.SysLabels("SysLabel105") & "', "
        ltrCRMProperties.Text &= "'6:" & oGlobalSettings.SysLabels("SysLabel104") & "', '7:" & oGlobalSettings.SysLabels("SysLabel111") & "', '8:" & oGlobalSettings.SysLabels("SysLabel110") & "', '9:" & oGlobalSettings.SysLabels("SysLabel106") & "')"
        ltrCRMLookupQueries.Text = "new Array('1:SELECT PrimaryCategoryID AS [Key], PrimaryCategory AS [Value] FROM tbl_VCRMOrganizationPrimaryCategory UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', '2:SELECT SecondaryCategoryID AS [Key], SecondaryCategory AS [Value] FROM tbl_VCRMOrganizationSecondaryCategory UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', "
        ' CRM key 3 differs from the others: its "{ Any }" row has a NULL key, and it sorts
        ' descending.
        ltrCRMLookupQueries.Text &= "'3:SELECT OrganizationID AS [Key], Name1 AS [Value] FROM tbl_VCRMOrganization UNION SELECT NULL As [Key], \'{ Any }\' As [Value] ORDER BY [Value] DESC'"
        ltrCRMLookupQueries.Text &= ", '4:SELECT UserID AS [Key], FirstName + \' \' + LastName  As [Value] FROM tbl_Users UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', "
        ltrCRMLookupQueries.Text &= "'5:SELECT OrganizationTypeID AS [Key], OrganizationType AS [Value] FROM tbl_VCRMOrganizationType UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', '6:SELECT LeadSourceID AS [Key], LeadSource AS [Value] FROM tbl_VCRMLeadSource UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', "
        ltrCRMLookupQueries.Text &= "'7:SELECT ContactTypeID AS [Key], ContactType AS [Value] FROM tbl_VCRMContactType UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', '8:SELECT IndustryID AS [Key], Industry AS [Value] FROM tbl_VCRMIndustry UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]', "
        ltrCRMLookupQueries.Text &= "'9:SELECT RatingID AS [Key], Rating AS [Value] FROM tbl_VCRMRating UNION SELECT 0 As [Key], \'{ Any }\' As [Value] ORDER BY [Value]')"

    End Sub

    ''' <summary>
    ''' For each data row, wires the remove button to cmdRemoveItem with the grid row index and '1',
    ''' and attaches the URL as a hover tip. The row index equals the Link position that Remove_Link
    ''' counts.
    ''' </summary>
    Sub Bound_MyLinks(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvMyLinks.RowDataBound

        Dim RowView As DataRowView
        Dim HRButton As HtmlInputButton

        If objArgs.Row.RowType = DataControlRowType.DataRow Then

            RowView = objArgs.Row.DataItem
            HRButton = CType(objArgs.Row.FindControl("btnRemoveLink"), HtmlInputButton)
            HRButton.Attributes.Add("onclick", "cmdRemoveItem('" & objArgs.Row.RowIndex & "', '1')")

            Dim strTip As String = String.Empty
            If IsDBNull(RowView("URL")) = False Then
                strTip = RowView("URL")
                ' Any URL containing "javascript", in any case, is shown as a fixed label instead
                ' of its text.
                If InStr(strTip, "javascript", CompareMethod.Text) <> 0 Then strTip = "JavaScript Function"
            Else
                strTip = ""
            End If

            Dim strMouseOver As String = String.Empty

            ' Decoding before encoding keeps entities already in the stored text from being
            ' escaped twice. JavaScriptStringEncode then makes the tip text fit inside the
            ' single-quoted Tip argument.
            strMouseOver = "Tip('" & HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(HttpUtility.HtmlDecode(strTip))) & "', TITLE, '');"

            objArgs.Row.Cells(0).Attributes("onmouseover") = strMouseOver
            objArgs.Row.Cells(0).Attributes("onmouseout") = "UnTip();"
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this);"

        End If

    End Sub

    ''' <summary>
    ''' Like Bound_MyLinks, but uses type '2' and builds an HTML table of the report's parameters
    ''' for the tip, titled with the report name.
    ''' </summary>
    Sub Bound_MyReports(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvMyReports.RowDataBound
        Dim RowView As DataRowView
        Dim HRButton As HtmlInputButton

        If objArgs.Row.RowType = DataControlRowType.DataRow Then

            RowView = objArgs.Row.DataItem
            HRButton = CType(objArgs.Row.FindControl("btnRemoveReport"), HtmlInputButton)
            HRButton.Attributes.Add("onclick", "cmdRemoveItem('" & objArgs.Row.RowIndex & "', '2')")

            Dim arrValues() As String = Nothing : Dim strValues As String = ""
            Dim strReportName As String = String.Empty

            If IsDBNull(RowView("Name")) = False Then
                strReportName = RowView("Name")
            Else
                strReportName = ""
            End If

            If IsDBNull(RowView("Parameters")) = False Then
                strValues = RowView("Parameters")
            Else
                strValues = ""
            End If

            ' Restores the & separators that InnerXml escaped, so splitting on & works.
            strValues = Replace(strValues, "&amp;", "&", Compare:=CompareMethod.Text)
            arrValues = strValues.Split("&")

            Dim strMouseOver As String = String.Empty
            strMouseOver = "<table border=0 cellpadding=2 cellspacing=0><tr><td align=left valign=top colspan=2>Parameters</td></tr>"
            Dim arrParams() As String : Dim i As Integer = 0
            ' Only name=value pieces make rows. For "reportid=5&param1=0&param2=3" the rows are
            ' reportid: 5 and param2: 3, because pieces containing "param" are dropped when their
            ' value is 0.
            For i = 0 To UBound(arrValues)
                arrParams = arrValues(i).Split("=")
                If UBound(arrParams) > 0 Then
                    If InStr(arrValues(i), "param") > 0 Then
                        If CInt(arrParams(1)) <> 0 Then
                            strMouseOver &= "<tr><td align=left valign=top nowrap=nowrap>" & HttpUtility.HtmlEncode(HttpUtility.HtmlDecode(arrParams(0))) & ": </td><td align=left valign=top nowrap=nowrap>" & HttpUtility.HtmlEncode(HttpUtility.HtmlDecode(arrParams(1))) & "</td></tr>"
                        End If
                    Else
                        strMouseOver &= "<tr><td align=left valign=top nowrap=nowrap>" & HttpUtility.HtmlEncode(HttpUtility.HtmlDecode(arrParams(0))) & ": </td><td align=left valign=top nowrap=nowrap>" & HttpUtility.HtmlEncode(HttpUtility.HtmlDecode(arrParams(1))) & "</td></tr>"
                    End If

                End If
            Next
            strMouseOver &= "</table>"
            ' The finished table and the encoded report name are both JavaScript-encoded for the
            ' single-quoted Tip call.
            strMouseOver = "Tip('" & HttpUtility.JavaScriptStringEncode(strMouseOver) & "', TITLE, '" & HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(strReportName)) & "');"

            objArgs.Row.Cells(0).Attributes("onmouseover") = strMouseOver
            objArgs.Row.Cells(0).Attributes("onmouseout") = "UnTip();"
            objArgs.Row.Attributes("onclick") = "CmdRecordClick(this);"
        End If
    End Sub

End Class
