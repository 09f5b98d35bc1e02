' Serves XML documents to report screens: one report's details, lookup lists of value and text
' pairs picked by a mode and a record type, and key and value lists for one report parameter read
' from the report's stored XML. Each web method builds its reply as a string, escapes free text
' with XMLSafe, then parses it with LoadXml, so any markup left unescaped in the string makes the
' call throw instead of returning. The connection string and list labels come from the
' GlobalSettings object held by each service instance. Session state is enabled on every method,
' and GetLookupList reads the signed-in user from Session("HD_USER").
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Web.Security
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Xml
Imports AlreRen.belroLor

<System.Web.Services.WebService(Namespace:="http://vendor.example/webservices/")> _
Public Class Report1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Created with each service instance. Its ConnectionString feeds both strConnect and the
    ''' objects built in GetReportByID, and its SysLabels supplies most lookup list labels.
    ''' </summary>
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Field initializers run in declaration order, so oGlobalSettings already exists when this
    ''' line reads its ConnectionString.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.ConnectionString

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'CODEGEN: The following procedure is required by the Web Services Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        components = New System.ComponentModel.Container
    End Sub

    ''' <summary>
    ''' Releases the component container only on an explicit dispose, then always lets the base
    ''' service clean up.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' Returns SystemReport/ReportDetails with the ID, name, description and report data. Details
    ''' are loaded only if SecurityCheck.RunCheck passes. When the check fails, GetReportDetails is
    ''' never called, so the reply carries the requested ID and whatever a new ReportDetails holds.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function GetReportByID(intReportID As Integer) As XmlDocument
        Dim oReportDetails As New AlreRen.belroLor.Library.ReportDetails
        Dim oXMLReturn As New XmlDocument
        Dim strReturnXml As String = String.Empty
        Dim oSecurityCheck As New SecurityCheck

        ' Both objects need the connection string set before RunCheck or GetReportDetails is
        ' called.
        oReportDetails.ConnectionString = oGlobalSettings.ConnectionString
        oSecurityCheck.ConnectionString = oGlobalSettings.ConnectionString
        oReportDetails.ID = intReportID
        ' only for a logged in user who may run the report, as on the report list: report users see
        ' user reports (2), admin report users admin and user reports (1, 2)
        If oSecurityCheck.RunCheck Then
            ' Details must be loaded first because the permission test below reads the report's
            ' Security value.
            oReportDetails.GetReportDetails()
            ' Worked cases: Security 2 passes with either right. Security 1 passes only with
            ' CanRunAdminReports. Any other Security value fails for every user, so its details
            ' are dropped.
            If Not ((oSecurityCheck.UserDetails.CanRunReports And oReportDetails.Security = 2) Or _
                    (oSecurityCheck.UserDetails.CanRunAdminReports And (oReportDetails.Security = 1 Or oReportDetails.Security = 2))) Then
                ' Swapping in a new object discards the loaded name, description and report text.
                ' The ID is set again so the reply still names the requested report.
                oReportDetails = New AlreRen.belroLor.Library.ReportDetails
                oReportDetails.ID = intReportID
            End If
        End If
        oSecurityCheck = Nothing
        ' Name and description go into element text, so the characters that would break parsing
        ' are escaped here.
        oReportDetails.Name = XMLSafe(oReportDetails.Name)
        oReportDetails.Description = XMLSafe(oReportDetails.Description)

        Dim strReport As String = String.Empty
        ' The stored report already wraps its content in ReportData. Its tags are stripped so the
        ' content can be wrapped once below without nesting. The content is not escaped, so it
        ' must be well-formed XML markup or LoadXml throws.
        strReport = Replace(Replace(oReportDetails.Report, "<ReportData>", ""), "</ReportData>", "")

        strReturnXml = "<ReportDetails><ReportID>" & oReportDetails.ID.ToString & "</ReportID><ReportName>" & oReportDetails.Name & "</ReportName><Description>" & oReportDetails.Description & "</Description><ReportData>" & strReport & "</ReportData></ReportDetails>"
        ' SystemReport is the single root element that LoadXml requires.
        strReturnXml = "<SystemReport>" & strReturnXml & "</SystemReport>"

        ' A parse failure here is not caught and reaches the caller as an exception.
        oXMLReturn.LoadXml(strReturnXml)

        Return oXMLReturn
    End Function
    ''' <summary>
    ''' Returns LookupList with a label attribute and Data elements holding text and value.
    ''' LookupMode picks the field to list, and RecordTypeID picks the record family named in the
    ''' case comments. Any pair that matches no case leaves both the label and the query empty, so
    ''' the reply has no Data elements at all.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function GetLookupList(LookupMode As Integer, RecordTypeID As Integer) As XmlDocument
        Dim oXMLReturn As New XmlDocument
        Dim strReturnXml As String = String.Empty
        Dim strValue As String = String.Empty
        Dim strText As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim strListName As String = String.Empty
        ' Created even when no query ends up running. It is only used when strSQL is set.
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        ' Modes 4 to 9 have Case Else branches, so every record type gets a list there. Modes 1 to
        ' 3 and 10 to 18 list nothing for record types they do not name.
        Select Case LookupMode
            Case 1 ''//By Queue
                Select Case RecordTypeID
                    Case 1 ''//Cases
                        ' With no user in session, nothing is set. For example, LookupMode 1 with
                        ' RecordTypeID 4 and no login returns <LookupList label=""></LookupList>.
                        If Not IsNothing(Session("HD_USER")) Then
                            strListName = oGlobalSettings.SysLabels("SysLabel8")
                            ' Lists only active queues (QueueStatus = 1) that the session user is
                            ' a member of. The user ID is an integer, so it is written straight
                            ' into the statement.
                            strSQL = "SELECT tbl_Queues.QueueID As Value, tbl_Queues.QueueName As Text From tbl_Queues INNER JOIN tbl_QueueUsers ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID  WHERE tbl_QueueUsers.UserID = " & CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID.ToString & " AND tbl_Queues.QueueStatus = 1  ORDER BY QueueName"
                        End If
                    Case 4 ''//Problems
                        If Not IsNothing(Session("HD_USER")) Then
                            strListName = oGlobalSettings.SysLabels("SysLabel8")
                            strSQL = "SELECT tbl_Queues.QueueID As Value, tbl_Queues.QueueName As Text From tbl_Queues INNER JOIN tbl_QueueUsers ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID  WHERE tbl_QueueUsers.UserID = " & CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID.ToString & " AND tbl_Queues.QueueStatus = 1  ORDER BY QueueName"
                        End If
                    Case 8 ''//Changes
                        If Not IsNothing(Session("HD_USER")) Then
                            strListName = oGlobalSettings.SysLabels("SysLabel8")
                            strSQL = "SELECT tbl_Queues.QueueID As Value, tbl_Queues.QueueName As Text From tbl_Queues INNER JOIN tbl_QueueUsers ON tbl_QueueUsers.QueueID = tbl_Queues.QueueID  WHERE tbl_QueueUsers.UserID = " & CType(Session("HD_USER"), AlreRen.belroLor.Library.UserDetails).UserID.ToString & " AND tbl_Queues.QueueStatus = 1  ORDER BY QueueName"
                        End If
                    Case 101 ''//Organizations
                        strListName = oGlobalSettings.SysLabels("SysLabel108")
                        strSQL = "SELECT tbl_VCRMOrganizationPrimaryCategory.PrimaryCategoryID As Value, tbl_VCRMOrganizationPrimaryCategory.PrimaryCategory As Text From tbl_VCRMOrganizationPrimaryCategory ORDER BY PrimaryCategory"
                    Case 102 ''//Contacts
                        strListName = oGlobalSettings.SysLabels("SysLabel108")
                        strSQL = "SELECT tbl_VCRMContactPrimaryCategory.PrimaryCategoryID As Value, tbl_VCRMContactPrimaryCategory.PrimaryCategory As Text From tbl_VCRMContactPrimaryCategory ORDER BY PrimaryCategory"
                    Case Else
                End Select
            Case 2 ''//By Category
                Select Case RecordTypeID
                    Case 1 ''//Cases
                        strListName = oGlobalSettings.SysLabels("SysLabel9")
                        ' A constant SELECT with no table. It yields one row with Value -1 and
                        ' Text "{ Any }" for these record types.
                        strSQL = "SELECT '-1' As Value, '{ Any }' As Text"
                    Case 4 ''//Problems
                        strListName = oGlobalSettings.SysLabels("SysLabel9")
                        strSQL = "SELECT '-1' As Value, '{ Any }' As Text"
                    Case 8 ''//Changes
                        strListName = oGlobalSettings.SysLabels("SysLabel9")
                        strSQL = "SELECT '-1' As Value, '{ Any }' As Text"
                    Case 101 ''//Organizations
                        strListName = oGlobalSettings.SysLabels("SysLabel109")
                        strSQL = "SELECT tbl_VCRMOrganizationSecondaryCategory.SecondaryCategoryID As Value, tbl_VCRMOrganizationSecondaryCategory.SecondaryCategory As Text From tbl_VCRMOrganizationSecondaryCategory ORDER BY SecondaryCategory"
                    Case 102 ''//Contacts
                        strListName = oGlobalSettings.SysLabels("SysLabel109")
                        strSQL = "SELECT tbl_VCRMContactSecondaryCategory.SecondaryCategoryID As Value, tbl_VCRMContactSecondaryCategory.SecondaryCategory As Text From tbl_VCRMContactSecondaryCategory ORDER BY SecondaryCategory"
                    Case Else
                End Select
            Case 3 ''//By Library Item
                Select Case RecordTypeID
                    Case 1 ''//Cases
                        strListName = oGlobalSettings.SysLabels("SysLabel10")
                        strSQL = "SELECT '-1' As Value, '{ Any }' As Text"
                    Case 4 ''//Problems
                        strListName = oGlobalSettings.SysLabels("SysLabel10")
                        strSQL = "SELECT '-1' As Value, '{ Any }' As Text"
                    Case 8 ''//Changes
                        strListName = oGlobalSettings.SysLabels("SysLabel10")
                        strSQL = "SELECT '-1' As Value, '{ Any }' As Text"
                    Case 101 ''//Organizations
                        strListName = oGlobalSettings.SysLabels("SysLabel101")
                        ' The ID is cast to varchar so the Value column arrives as text, the same
                        ' as the string values used by the constant queries.
                        strSQL = "SELECT CAST(tbl_VCRMOrganization.OrganizationID As varchar(50)) As Value, tbl_VCRMOrganization.Name1 As Text From tbl_VCRMOrganization ORDER BY Name1"
                    Case 102 ''//Contacts
                        strListName = "Contacts"
                        ' The contact's display text is first and last name joined with a space
                        ' and cast to nvarchar(500).
                        strSQL = "SELECT CAST(tbl_VCRMContact.ContactID As varchar(50)) As Value, CAST(tbl_VCRMContact.FirstName + ' ' + tbl_VCRMContact.LastName As nvarchar(500)) As Text From tbl_VCRMContact ORDER BY FirstName, LastName"
                    Case Else
                End Select
            ' Any record type other than 4, 8, 101 or 102, including 1, falls to the Case Else
            ' call type list.
            Case 4
                Select Case RecordTypeID
                    Case 4 ''//Problems
                        strListName = oGlobalSettings.SysLabels("SysLabel35")
                        strSQL = "SELECT tbl_ProblemType.ProblemTypeID As Value, tbl_ProblemType.ProblemTypeTitle As Text From tbl_ProblemType ORDER BY ProblemTypeTitle"
                    Case 8 ''//Changes
                        strListName = oGlobalSettings.SysLabels("SysLabel43")
                        strSQL = "SELECT tbl_ChangeRequestType.ChangeRequestTypeID As Value, tbl_ChangeRequestType.ChangeRequestTypeTitle As Text From tbl_ChangeRequestType ORDER BY ChangeRequestTypeTitle"
                    Case 101, 102 ''//Organizations, Contacts
                        strListName = oGlobalSettings.SysLabels("SysLabel103")
                        strSQL = "SELECT tbl_Users.UserID As Value, CAST(tbl_Users.FirstName + ' ' + tbl_Users.LastName As nvarchar(500)) As Text From tbl_Users ORDER BY FirstName, LastName"
                    Case Else
                        strListName = oGlobalSettings.SysLabels("SysLabel4")
                        strSQL = "SELECT tbl_CallType.CallTypeID As Value, tbl_CallType.CallTypeTitle As Text From tbl_CallType ORDER BY CallTypeTitle"
                End Select
            Case 5
                Select Case RecordTypeID
                    Case 4 ''//Problems
                        ' The label is a system label with " Status" appended, so it follows
                        ' whatever text that label holds.
                        strListName = oGlobalSettings.SysLabels("SysLabel33") & " Status"
                        strSQL = "SELECT tbl_ProblemStatus.ProblemStatusID As Value, tbl_ProblemStatus.ProblemStatusTitle As Text From tbl_ProblemStatus ORDER BY ProblemStatusTitle"
                    Case 8 ''//Changes
                        strListName = oGlobalSettings.SysLabels("SysLabel41") & " Status"
                        strSQL = "SELECT tbl_ChangeRequestStatus.ChangeRequestStatusID As Value, tbl_ChangeRequestStatus.ChangeRequestStatusTitle As Text From tbl_ChangeRequestStatus ORDER BY ChangeRequestStatusTitle"
                    Case 101, 102 ''//Organizations, Contacts
                        strListName = oGlobalSettings.SysLabels("SysLabel105")
                        strSQL = "SELECT tbl_VCRMOrganizationType.OrganizationTypeID As Value, tbl_VCRMOrganizationType.OrganizationType As Text From tbl_VCRMOrganizationType ORDER BY OrganizationType"
                    Case Else
                        strListName = oGlobalSettings.SysLabels("SysLabel1") & " Status"
                        strSQL = "SELECT tbl_CallStatus.CallStatusID As Value, tbl_CallStatus.CallStatusTitle As Text From tbl_CallStatus ORDER BY CallStatusTitle"
                End Select
            Case 6 ''//By Received By
                Select Case RecordTypeID
                    Case 101, 102 ''//Organizations, Contacts
                        strListName = oGlobalSettings.SysLabels("SysLabel104")
                        strSQL = "SELECT tbl_VCRMLeadSource.LeadSourceID As Value, tbl_VCRMLeadSource.LeadSource As Text From tbl_VCRMLeadSource ORDER BY LeadSource"
                    Case Else
                        strListName = "Received By"
                        strSQL = "SELECT tbl_ReceivedBy.ReceivedByID As Value, tbl_ReceivedBy.ReceivedByTitle As Text From tbl_ReceivedBy ORDER BY ReceivedByTitle"
                End Select
            Case 7 ''//By Urgency
                Select Case RecordTypeID
                    Case 101, 102 ''//Organizations, Contacts
                        strListName = oGlobalSettings.SysLabels("SysLabel111")
                        strSQL = "SELECT tbl_VCRMContactType.ContactTypeID As Value, tbl_VCRMContactType.ContactType As Text From tbl_VCRMContactType ORDER BY ContactType"
                    Case Else
                        strListName = "Urgency"
                        strSQL = "SELECT tbl_Urgency.UrgencyID As Value, tbl_Urgency.Urgency As Text From tbl_Urgency ORDER BY Urgency"
                End Select
            Case 9
                Select Case RecordTypeID
                    Case 101, 102 ''//Organizations, Contacts
                        strListName = oGlobalSettings.SysLabels("SysLabel106")
                        strSQL = "SELECT tbl_VCRMRating.RatingID As Value, tbl_VCRMRating.Rating As Text From tbl_VCRMRating ORDER BY Rating"
                    Case Else
                        strListName = "Risk"
                        strSQL = "SELECT tbl_Risk.RiskID As Value, tbl_Risk.Risk As Text From tbl_Risk ORDER BY Risk"
                End Select
            ' Case order does not matter here because every mode value is distinct. Mode 8 is
            ' matched wherever it appears.
            Case 8
                Select Case RecordTypeID
                    Case 101, 102 ''//Organizations, Contacts
                        strListName = oGlobalSettings.SysLabels("SysLabel110")
                        strSQL = "SELECT tbl_VCRMIndustry.IndustryID As Value, tbl_VCRMIndustry.Industry As Text From tbl_VCRMIndustry ORDER BY Industry"
                    Case Else
                        strListName = oGlobalSettings.SysLabels("SysLabel46")
                        strSQL = "SELECT tbl_ProductType.ProductTypeID As Value, tbl_ProductType.ProductType As Text From tbl_ProductType ORDER BY ProductType"
                End Select
            Case 10 ''//Product
                Select Case RecordTypeID
                    Case 1, 4, 8 ''//Cases, Problems, Changes
                        strListName = oGlobalSettings.SysLabels("SysLabel47")
                        strSQL = "SELECT tbl_Product.ProductID As Value, tbl_Product.Product As Text From tbl_Product ORDER BY Product"
                    Case Else
                        ' An empty label with no query gives an empty LookupList for record types
                        ' outside 1, 4 and 8.
                        strListName = ""
                End Select
            Case 11 ''//Priority
                Select Case RecordTypeID
                    Case 1, 4, 8 ''//Cases, Problems, Changes
                        strListName = "Priority"
                        strSQL = "SELECT '-1' As Value, '{ Any }' As Text"
                    Case Else
                        strListName = ""
                End Select
            Case 12 ''//Impact
                Select Case RecordTypeID
                    Case 1, 4, 8 ''//Cases, Problems, Changes
                        strListName = oGlobalSettings.SysLabels("SysLabel48")
                        strSQL = "SELECT tbl_Impact.ImpactID As Value, tbl_Impact.Impact As Text From tbl_Impact ORDER BY Impact"
                    Case Else
                        strListName = ""
                End Select
            Case 13 ''//Key 1
                Select Case RecordTypeID
                    Case 1, 4, 8 ''//Cases, Problems, Changes
                        strListName = "Key 1"
                        strSQL = "SELECT '-1' As Value, '{ Any }' As Text"
                    Case Else
                        strListName = ""
                End Select
            Case 15 ''//Key 2
                Select Case RecordTypeID
                    Case 1, 4, 8 ''//Cases, Problems, Changes
                        strListName = "Key 2"
                        strSQL = "SELECT '-1' As Value, '{ Any }' As Text"
                    Case Else
                        strListName = ""
                End Select
            Case 17 ''//Key 3
                Select Case RecordTypeID
                    Case 1, 4, 8 ''//Cases, Problems, Changes
                        strListName = "Key 3"
                        strSQL = "SELECT '-1' As Value, '{ Any }' As Text"
                    Case Else
                        strListName = ""
                End Select
            Case 14 ''//Service Area
                Select Case RecordTypeID
                    Case 1, 4, 8 ''//Cases, Problems, Changes
                        strListName = oGlobalSettings.SysLabels("SysLabel49")
                        strSQL = "SELECT tbl_ServiceArea.ServiceAreaID As Value, tbl_ServiceArea.ServiceArea As Text From tbl_ServiceArea ORDER BY ServiceArea"
                    Case Else
                        strListName = ""
                End Select
            Case 16 ''//Symptom Code
                Select Case RecordTypeID
                    Case 1, 4, 8 ''//Cases, Problems, Changes
                        strListName = oGlobalSettings.SysLabels("SysLabel50")
                        strSQL = "SELECT tbl_SymptomCode.SymptomCodeID As Value, tbl_SymptomCode.SymptomCode As Text From tbl_SymptomCode ORDER BY SymptomCode"
                    Case Else
                        strListName = ""
                End Select
            Case 18 ''//Cause Code
                Select Case RecordTypeID
                    Case 1, 4, 8 ''//Cases, Problems, Changes
                        strListName = oGlobalSettings.SysLabels("SysLabel51")
                        strSQL = "SELECT tbl_CauseCode.CauseCodeID As Value, tbl_CauseCode.CauseCode As Text From tbl_CauseCode ORDER BY CauseCode"
                    Case Else
                        strListName = ""
                End Select
        End Select

        ' The database is read, and the "{ Any }" entry added, only when some case chose a query.
        If strSQL <> "" Then
            Dim dr As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)

            ' Every non-empty list starts with an "{ Any }" entry whose value is -1, ahead of the
            ' query rows.
            strReturnXml = "<Data><text>{ Any }</text><value>-1</value></Data>"

            While dr.Read
                strText = String.Empty
                strValue = String.Empty
                ' A NULL column becomes an empty string, so a row with NULL Text still yields a
                ' Data element with empty text.
                If Not IsDBNull(dr("Text")) Then
                    ' The column value is converted to String implicitly, so integer IDs become
                    ' their decimal text.
                    strText = dr("Text")
                End If
                If Not IsDBNull(dr("Value")) Then
                    strValue = dr("Value")
                End If
                ' Only the text is escaped. The value is inserted as read.
                strText = XMLSafe(strText)
                strReturnXml = strReturnXml & "<Data><text>" & strText & "</text><value>" & strValue & "</value></Data>"
            End While
            ' The reader is closed after all rows are read, releasing its connection. Both
            ' references are then dropped.
            dr.Close()
            dr = Nothing
            db = Nothing
        End If

        ' The label goes into the attribute exactly as chosen above. It is empty when no case
        ' matched.
        strReturnXml = "<LookupList label=""" & strListName & """>" & strReturnXml & "</LookupList>"
        oXMLReturn.LoadXml(strReturnXml)

        Return oXMLReturn
    End Function
    ''' <summary>
    ''' Finds, in the stored report XML, every element named "Param" plus intParamID (Param3 for 3).
    ''' From its "query" child it reads the SQL text and optional selectbelowkey and
    ''' selectbelowvalue attributes. It then runs that SQL and returns ParamList with one Data
    ''' key/value element per row, led by the select-below pair when there is one.
    ''' </summary>
    <WebMethod(EnableSession:=True)> _
    Public Function GetParamList(intReportID As Integer, intParamID As Integer) As XmlDocument
        Dim oXMLReturn As New XmlDocument
        Dim strReturnXml As String = String.Empty
        Dim strReportXML As String = String.Empty
        Dim strValue As String = String.Empty
        Dim strText As String = String.Empty
        Dim strQuery As String = String.Empty
        Dim strSelectBelowKey As String = String.Empty
        Dim strSelectBelowValue As String = String.Empty
        Dim strWhere As String = String.Empty
        Dim blnDefined As Boolean = False
        Dim db As SqlDatabase = New SqlDatabase(strConnect)
        Dim sqlCommand As String = String.Empty

        ' If no row matches, or Report is NULL, strReportXML stays empty. LoadXml then throws, and
        ' the Catch below leaves blnDefined False.
        sqlCommand = "SELECT Report FROM tbl_Reports WHERE ReportID = " & intReportID.ToString
        Dim dr As SqlDataReader = db.ExecuteReader(CommandType.Text, sqlCommand)
        If dr.Read Then
            If Not IsDBNull(dr("Report")) Then
                strReportXML = dr("Report")
            End If
        End If
        dr.Close()
        dr = Nothing

        Try
            oXMLReturn.LoadXml(strReportXML)
            ' GetElementsByTagName matches at any depth, so every Param element with this number
            ' is scanned in document order.
            Dim xnParam As System.Xml.XmlNodeList = oXMLReturn.GetElementsByTagName("Param" & intParamID.ToString)
            For Each xnInParam As XmlNode In xnParam
                Dim xnList As System.Xml.XmlNodeList = xnInParam.ChildNodes
                For Each xn As XmlNode In xnList
                    ' String.Compare is case-sensitive, so only a child named exactly "query"
                    ' counts.
                    Select Case String.Compare(xn.Name, "query")
                        Case 0
                            'Only double check query values
                            strQuery = xn.InnerText
                            ' An empty query text neither marks the parameter defined nor reads
                            ' its attributes.
                            If strQuery <> "" Then
                                blnDefined = True
                                Try
                                    ' A missing attribute makes Attributes(...) return Nothing, so
                                    ' .Value throws, and the empty Catch swallows it. Example:
                                    ' selectbelowkey present but selectbelowvalue absent sets the
                                    ' key and leaves the value as it was, usually empty.
                                    strSelectBelowKey = xn.Attributes("selectbelowkey").Value
                                    strSelectBelowValue = xn.Attributes("selectbelowvalue").Value
                                Catch
                                End Try
                            End If
                    End Select
                Next
            Next
        Catch RBex As Exception
            ' Any parse or traversal error means no query runs. A select-below key already read is
            ' still output.
            blnDefined = False
        End Try

        ' The select-below pair is written first, before any query rows, and even when no query is
        ' defined.
        If strSelectBelowKey <> "" Then
            strReturnXml = "<Data><key>" & strSelectBelowKey & "</key><value>" & strSelectBelowValue & "</value></Data>"
        End If
        If blnDefined Then
            ' The stored query runs as written. It must return columns named Key and Value,
            ' because the reader indexer throws for a missing column name.
            Dim drQuery As SqlDataReader = New SqlDatabase(strConnect).ExecuteReader(CommandType.Text, strQuery)
            Try
                While drQuery.Read
                    strText = String.Empty
                    strValue = String.Empty
                    If Not IsDBNull(drQuery("Key")) Then
                        ' Key fills the key element. NULLs in either column become empty strings.
                        strText = drQuery("Key")
                    End If
                    If Not IsDBNull(drQuery("Value")) Then
                        strValue = drQuery("Value")
                    End If
                    ' Both key and value are escaped here, unlike the lookup list values.
                    strText = XMLSafe(strText)
                    strValue = XMLSafe(strValue)
                    strReturnXml = strReturnXml & "<Data><key>" & strText & "</key><value>" & strValue & "</value></Data>"
                End While
            Finally
                ' The Finally block closes the reader even if reading a row or converting a column
                ' throws.
                drQuery.Close()
            End Try
            drQuery = Nothing
        End If

        ' LoadXml replaces the report XML parsed earlier into the same document with the new
        ' reply.
        strReturnXml = "<ParamList paramId=""" & intParamID.ToString & """>" & strReturnXml & "</ParamList>"
        oXMLReturn.LoadXml(strReturnXml)

        Return oXMLReturn
    End Function
    ''' <summary>
    ''' Escapes the characters that would break XML element text. "&amp;" is replaced first, so the
    ''' entities added in the later steps are not escaped a second time. Example: "a&lt;b &amp; c"
    ''' becomes "a&amp;lt;b &amp;amp; c". Quotes and apostrophes pass through unchanged.
    ''' </summary>
    Function XMLSafe(strTextData As String) As String
        strTextData = Replace(strTextData, "&", "&amp;")
        strTextData = Replace(strTextData, ">", "&gt;")
        strTextData = Replace(strTextData, "<", "&lt;")
        Return strTextData
    End Function

End Class
