' Records a help desk user's change of availability. The user picks a call template as the reason,
' and the page either creates a new call or updates the user's current open call from that
' template, writes audit entries for it, and then inserts a row into tbl_UserAvailability.
' Page_Load runs LoadSettings on every request, so the template id list and the available-template
' array exist before SetupTemplates runs on the first load or SaveCurrentStatus runs on postback.
' Both are plain instance fields rebuilt for each page object. GetCurrentStatus keeps the record
' id and type of the latest availability row in hidden fields; these post back and tell
' SaveCurrentStatus whether to create a call (id 0) or update one. CalcDueDate, MinsToTime and the
' name and key lookups are helpers used while building the call and its audit text.
Imports System.Configuration
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Public Class inout
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Keeps its "Available" default throughout the shown code; the status actually shown is
    ''' written to lblAvailability and hdnCurrentStatus instead.
    ''' </summary>
    Public CurrentStatus As String = "Available"
    ''' <summary>
    ''' Gets its connection string in Page_Load before LoadSettings runs. SaveCurrentStatus and
    ''' CalcDueDate read SiteID, Region, UseMasterCounters and SysLabels from it, so it must stay
    ''' set until SaveCurrentStatus returns.
    ''' </summary>
    Public oGlobalSettings As New GlobalSettings

    ''' <summary>
    ''' Comma-separated numeric template ids from the settings file, built by LoadSettings and
    ''' placed straight into the IN clause of SetupTemplates; ids 4 and 7 give "4,7".
    ''' </summary>
    Private strCallTemplateIDs As String = String.Empty
    ''' <summary>
    ''' Has one slot per Template element plus one. Each slot holds the element's id where its
    ''' typeid is 1, and 0 otherwise. SaveCurrentStatus searches it to decide whether the chosen
    ''' reason marks the user available or away.
    ''' </summary>
    Dim aryAvailableTemplates() As Integer = Nothing

    ''' <summary>
    ''' Read once per page object and handed to every database helper and library object the page
    ''' creates.
    ''' </summary>
    Private strConnectionString As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Private oSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' Stays -1 until the security check succeeds. After that it holds the signed-in user, who is
    ''' the default subject of the status and the author of every audit entry.
    ''' </summary>
    Private intReqUserID As Integer = -1
    ''' <summary>
    ''' Filled from the session only on postback, and passed as the last argument of every audit log
    ''' write.
    ''' </summary>
    Private strGeoLocation As String = String.Empty

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        oSecurityCheck.ConnectionString = strConnectionString
        ' On a failed check the user is sent to the denied page. Response.Redirect with one
        ' argument ends the current response, so the rest of Page_Load does not run for that
        ' request.
        If oSecurityCheck.RunCheck Then
            intReqUserID = oSecurityCheck.UserID
        Else
            Response.Redirect("../../denied.aspx")
        End If
        ' The check object is needed only for the user id, so it is released as soon as that is
        ' read.
        oSecurityCheck = Nothing

        oGlobalSettings.ConnectionString = strConnectionString
        ' Runs on every request, not only the first, because SaveCurrentStatus on postback needs
        ' aryAvailableTemplates, and a new page object starts with it empty.
        LoadSettings()

        If Not Page.IsPostBack Then
            ' Only mode=1 in the query string lets the user pick someone else to act for;
            ' otherwise the list is disabled.
            If Request.QueryString("mode") = "1" Then
                lstActionFor.Disabled = False
            Else
                lstActionFor.Disabled = True
            End If

            ' Each loading step runs only while lblError is empty. A failed settings load
            ' therefore skips the template query, and a failed template query skips the status
            ' lookup.
            If lblError.Text = "" Then
                SetupTemplates()
            End If

            If lblError.Text = "" Then
                GetCurrentStatus()
            End If

            ' Runs whatever happened before it and has no error handler of its own, so a failure
            ' here is not caught by the page.
            GetAvailableUsers()
        Else
            ' The geolocation is needed only when saving, so it is read only on postback.
            If Not IsNothing(Session.Item("HD_GEOLOCATION")) Then
                strGeoLocation = CStr(Session.Item("HD_GEOLOCATION"))
            End If

            ' When another user is chosen, their status is reloaded so the hidden record id and
            ' type point at that user's call before saving. With 0 (Myself), the hidden values
            ' posted back from the first load are used as they are.
            If lstActionFor.Value <> 0 Then
                GetCurrentStatus(CInt(lstActionFor.Value))
            End If

            ' Runs on every postback; it does nothing unless a reason other than the placeholder
            ' was chosen.
            SaveCurrentStatus()
        End If
        ' Released only after SaveCurrentStatus, which reads it.
        oGlobalSettings = Nothing

        Page.DataBind()
    End Sub

    ''' <summary>
    ''' Reads inout_settings.xml from the page's folder and fills strCallTemplateIDs and
    ''' aryAvailableTemplates from its Template elements. Any failure is reported in lblError, which
    ''' Page_Load then uses to skip the later loading steps.
    ''' </summary>
    Public Sub LoadSettings()
        Try
            ' Carries the id from the id attribute to the typeid attribute of the same element. It
            ' is set only when an id attribute is read, so id must come before typeid within an
            ' element for the two to pair.
            Dim intTemplateID As Integer = 0

            Dim oXMLDoc As New XmlDocument
            oXMLDoc.Load(Server.MapPath("inout_settings.xml"))
            Dim oTemplateList As XmlNodeList = oXMLDoc.GetElementsByTagName("Template")
            Dim oXMLNode As XmlNode
            Dim oXMLAttrCol As XmlAttributeCollection
            Dim oXMLAttr As XmlAttribute

            Dim intNumNodes As Integer = oTemplateList.Count
            ' ReDim with the element count gives indices 0 to intNumNodes, one more slot than
            ' there are elements. Unused slots stay 0, which never matches because
            ' SaveCurrentStatus does nothing for template 0.
            ReDim aryAvailableTemplates(intNumNodes)
            Dim intNodeCount As Integer = 0

            For Each oXMLNode In oTemplateList
                oXMLAttrCol = oXMLNode.Attributes
                For Each oXMLAttr In oXMLAttrCol
                    ' Attribute names are compared ignoring case, so "ID" and "Id" match as well.
                    If String.Compare(oXMLAttr.Name, "id", True) = 0 Then
                        ' A non-numeric id is left out of the id list and resets intTemplateID to
                        ' 0, so that element cannot mark a slot.
                        If IsNumeric(oXMLAttr.InnerText) Then
                            intTemplateID = CInt(oXMLAttr.InnerText)
                            strCallTemplateIDs += oXMLAttr.InnerText & ","
                        Else
                            intTemplateID = 0
                        End If
                    End If
                    If String.Compare(oXMLAttr.Name, "typeid", True) = 0 Then
                        If (IsNumeric(oXMLAttr.InnerText)) Then
                            ' Only typeid 1 together with a positive id fills the element's slot.
                            ' For example, id 5 with typeid 1 puts 5 in the slot, while id 5 with
                            ' typeid 2 leaves it at 0.
                            If (CInt(oXMLAttr.InnerText) = 1) And (intTemplateID > 0) Then
                                aryAvailableTemplates(intNodeCount) = intTemplateID
                            End If
                        End If
                    End If
                Next
                ' The slot index moves on for every element, even one that set nothing, so slot n
                ' always belongs to the nth Template element.
                intNodeCount += 1
            Next

            ' Drops the trailing comma added after each id; "4,7," becomes "4,7". With no numeric
            ' ids the string stays empty.
            If Len(strCallTemplateIDs) > 0 Then
                strCallTemplateIDs = Left(strCallTemplateIDs, Len(strCallTemplateIDs) - 1)
            End If
        Catch ex As Exception
            ' The message is rendered as HTML in the label, and its presence stops the later
            ' loading steps in Page_Load.
            lblError.Text = "An error occurred while loading settings file...<br /><br />Source: " & ex.Source & "<br />Message: " & ex.Message & "<br />"
        End Try
    End Sub

    ''' <summary>
    ''' Fills lstReason with the templates named in the settings file, plus a placeholder row with
    ''' value 0 that SaveCurrentStatus treats as no selection.
    ''' </summary>
    Public Sub SetupTemplates()
        Try
            Dim strSQL As String = String.Empty

            Dim db As SqlDatabase = New SqlDatabase(strConnectionString)

            ' UNION merges the placeholder with the table rows, and ORDER BY applies to the
            ' combined result, so the placeholder is sorted by name with the rest. If
            ' strCallTemplateIDs is empty, the IN list is empty, the query fails, and the catch
            ' below reports it.
            strSQL = "SELECT 0 As TemplateID, '{ Select Below }' As TemplateName " & _
                     "UNION SELECT TemplateID, TemplateName FROM tbl_CallTemplates " & _
                     "WHERE TemplateID IN (" & strCallTemplateIDs & ") ORDER BY TemplateName"

            Dim ds As New DataSet
            ds = db.ExecuteDataSet(CommandType.Text, strSQL)

            ' TemplateName is shown to the user and TemplateID becomes the value that
            ' SaveCurrentStatus reads back with CInt.
            lstReason.DataSource = ds.Tables(0)
            lstReason.DataTextField = "TemplateName"
            lstReason.DataValueField = "TemplateID"
            lstReason.DataBind()
        Catch ex As Exception
            lblError.Text = "An error occurred while setting up the templates...<br /><br />Source: " & ex.Source & "<br />Message: " & ex.Message & "<br />"
        End Try
    End Sub

    ''' <summary>
    ''' Finds the latest availability row tied to an open call of a user: ActionFor, or the
    ''' signed-in user when it is 0. It shows that row's state in lblAvailability and keeps its
    ''' record id and type in hidden fields for SaveCurrentStatus.
    ''' </summary>
    Public Function GetCurrentStatus(Optional ByVal ActionFor As Integer = 0) As String
        Dim strStatus As String = String.Empty
        Try
            Dim strSQL As String = String.Empty

            Dim db As SqlDatabase = New SqlDatabase(strConnectionString)

            ' Both queries are identical except for the user id placed in the WHERE clause.
            If ActionFor = 0 Then
                ' TOP 1 with ORDER BY ActionCount DESC picks the most recent action. Only rows
                ' with RecordTypeID 1 joined to tbl_Calls count, and calls whose CallStatusID is
                ' 3, 6, 8 or 9 are excluded.
                strSQL = "SELECT TOP 1 UA.RecordID, UA.RecordTypeID, UA.IsAvailable, UA.TemplateID " & _
                         "FROM tbl_UserAvailability UA " & _
                         "INNER JOIN tbl_Calls C ON C.CallID = UA.RecordID AND UA.RecordTypeID = 1 " & _
                         "INNER JOIN tbl_CallAudit CA ON CA.ActionCount = UA.ActionCount AND UA.RecordTypeID = 1 " & _
                         "WHERE C.UserID = " & intReqUserID.ToString & " AND C.CallStatusID NOT IN (3,6,8,9) " & _
                         "ORDER BY UA.ActionCount DESC"
            Else
                strSQL = "SELECT TOP 1 UA.RecordID, UA.RecordTypeID, UA.IsAvailable, UA.TemplateID " & _
                         "FROM tbl_UserAvailability UA " & _
                         "INNER JOIN tbl_Calls C ON C.CallID = UA.RecordID AND UA.RecordTypeID = 1 " & _
                         "INNER JOIN tbl_CallAudit CA ON CA.ActionCount = UA.ActionCount AND UA.RecordTypeID = 1 " & _
                         "WHERE C.UserID = " & ActionFor.ToString & " AND C.CallStatusID NOT IN (3,6,8,9) " & _
                         "ORDER BY UA.ActionCount DESC"
            End If

            Dim drItems As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
            If drItems.Read Then
                ' A NULL IsAvailable leaves the label as it was.
                If Not IsDBNull(drItems.Item("IsAvailable")) Then
                    If CBool(drItems.Item("IsAvailable")) Then
                        lblAvailability.Text = "Available"
                    Else
                        lblAvailability.Text = "Away"
                    End If
                End If
                If Not IsDBNull(drItems.Item("TemplateID")) Then
                    Dim intTemplateID As Integer = CInt(drItems.Item("TemplateID"))
                End If
                If Not IsDBNull(drItems.Item("RecordID")) Then
                    ' These hidden fields post back with the form. On postback they decide which
                    ' call SaveCurrentStatus updates, unless Page_Load reloads them for another
                    ' user first.
                    hdnRecordID.Value = CStr(drItems.Item("RecordID"))
                End If
                If Not IsDBNull(drItems.Item("RecordTypeID")) Then
                    hdnRecordTypeID.Value = CStr(drItems.Item("RecordTypeID"))
                End If
            Else
                ' No matching row shows Offline. Record id 0 then makes SaveCurrentStatus create a
                ' new call instead of updating one.
                lblAvailability.Text = "Offline"
                hdnRecordID.Value = "0"
                hdnRecordTypeID.Value = "1"
            End If
            drItems.Close()
            drItems = Nothing

            ' Returns the label text; the calls in Page_Load ignore this value and rely only on
            ' the label and hidden fields.
            Return lblAvailability.Text
        Catch ex As Exception
            lblError.Text = "An error occurred while retrieving the current status...<br /><br />Source: " & ex.Source & "<br />Message: " & ex.Message & "<br />"
        End Try
        ' Reached only after an exception, so callers get an empty string in that case.
        Return strStatus
    End Function

    ''' <summary>
    ''' Fills lstActionFor with a "{ Myself }" row of value 0, followed by every user who is not
    ''' archived. Value 0 tells Page_Load and SaveCurrentStatus to use the signed-in user.
    ''' </summary>
    Public Sub GetAvailableUsers()
        Dim strSQL As String = String.Empty

        strSQL = "SELECT 0 As UserID, '{ Myself }' As Name " & _
                 "UNION SELECT UserID, FirstName + ' ' + LastName As Name FROM tbl_Users " & _
                 "WHERE Archived IS NULL OR Archived = 0 " & _
                 "ORDER BY Name"

        Dim db As SqlDatabase = New SqlDatabase(strConnectionString)

        Dim ds As New DataSet
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        lstActionFor.DataSource = ds.Tables(0).DefaultView
        lstActionFor.DataTextField = "Name"
        lstActionFor.DataValueField = "UserID"
        lstActionFor.DataBind()
    End Sub

    ''' <summary>
    ''' Turns the posted reason into a change to a call. It creates or updates the call from the
    ''' template, audits the changes, and saves the call. When an audit entry returned a positive
    ''' action count, it also records the new availability row.
    ''' </summary>
    Public Sub SaveCurrentStatus()
        ' The placeholder row gives 0, which skips all work below.
        Dim intTemplateID As Integer = CInt(lstReason.Value)
        ' A value of 0 comes from GetCurrentStatus when the user has no open availability record,
        ' and selects the create branch below.
        Dim intCallID As Integer = CInt(hdnRecordID.Value)
        Dim intSiteID As Integer = oGlobalSettings.SiteID
        Dim intActionCount As Integer = 0
        Dim strDueDate As String = String.Empty
        Dim intUserID As Integer = intReqUserID
        ' The user acted for replaces the signed-in user as the call's user, but intReqUserID
        ' stays the author of the audit entries.
        If lstActionFor.Value <> 0 Then
            intUserID = CInt(lstActionFor.Value)
        End If
        ' Clears any message from earlier steps so that only a failure of this save is shown.
        lblError.Text = ""

        If intTemplateID <> 0 Then
            Dim oDateTools As New DateFormatTools(strConnectionString)
            oDateTools.Region = oGlobalSettings.Region

            Dim oSystemTools As New SystemTools
            oSystemTools.ConnectionString = strConnectionString

            Dim oCallTemplate As New CallTemplateDetails
            oCallTemplate.ConnectionString = strConnectionString
            oCallTemplate.TemplateID = intTemplateID
            ' Nothing is saved when the template's details cannot be loaded.
            If oCallTemplate.GetCallTemplateDetails() Then
                Dim oOldCall As New CallDetails
                Dim oNewCall As New CallDetails
                Dim oAction As New ActionDetails
                oAction.ConnectionString = strConnectionString

                Dim strAuditText As String = String.Empty
                Dim strUpdateMessage As String = String.Empty

                ' When a time is chosen, its value is used as a number of minutes for this page's
                ' CalcDueDate, which works within the queue's working hours. Without a choice, the
                ' library's due date for the template's queue and priority is used.
                If lstTime.Value <> "" Then
                    strDueDate = oDateTools.CorrectFormat(CalcDueDate(oCallTemplate.QueueID, CInt(lstTime.Value)), True)
                Else
                    strDueDate = oDateTools.CorrectFormat(oSystemTools.CalcDueDate(oCallTemplate.QueueID, oCallTemplate.PriorityID, Now, oGlobalSettings.Region, 0), True)
                End If

                ' Record id 0 means there is no call to update, so a new one is numbered and built
                ' from the template.
                If intCallID = 0 Then
                    intCallID = oSystemTools.Get_NewCall(oGlobalSettings.UseMasterCounters)

                    oNewCall.ConnectionString = strConnectionString
                    oNewCall.CallID = intCallID
                    oNewCall.Problem = oCallTemplate.Problem
                    oNewCall.Description = oCallTemplate.Description
                    ' HDUserID is the signed-in user while UserID is the user acted for. When
                    ' acting for someone, the call is logged against them but records who made it.
                    oNewCall.HDUserID = intReqUserID
                    oNewCall.CallTypeID = oCallTemplate.CallTypeID
                    ' New calls get status 1; the update branch below sets 4.
                    oNewCall.CallStatusID = 1
                    oNewCall.ReceivedByID = oCallTemplate.ReceivedByID
                    oNewCall.QueueID = oCallTemplate.QueueID
                    oNewCall.SkillGroupID = oCallTemplate.SkillGroupID
                    oNewCall.UserID = intUserID
                    oNewCall.UrgencyID = oCallTemplate.UrgencyID
                    oNewCall.RiskID = oCallTemplate.RiskID
                    oNewCall.PriorityID = oCallTemplate.PriorityID
                    oNewCall.Key1 = oCallTemplate.Key1
                    oNewCall.Key2 = oCallTemplate.Key2
                    oNewCall.Key3 = oCallTemplate.Key3
                    ' DueDate is taken from the formatted string, so strDueDate must parse as a
                    ' date here or CDate throws.
                    oNewCall.DueDate = CDate(strDueDate)
                    oNewCall.EstSolDate = Nothing
                    oNewCall.ProductTypeID = oCallTemplate.ProductTypeID
                    oNewCall.ProductID = oCallTemplate.ProductID
                    oNewCall.ImpactID = oCallTemplate.ImpactID
                    oNewCall.ServiceAreaID = oCallTemplate.ServiceAreaID
                    oNewCall.SymptomCodeID = oCallTemplate.SymptomCodeID
                    oNewCall.CauseCodeID = oCallTemplate.CauseCodeID
                    oNewCall.CompanyID = oCallTemplate.CompanyID
                    oNewCall.CompanyIDGUID = oCallTemplate.CompanyIDGUID
                    oNewCall.ContactID = oCallTemplate.ContactID
                    oNewCall.ContactIDGUID = oCallTemplate.ContactIDGUID
                    oNewCall.CompanyName = oCallTemplate.CompanyName
                    oNewCall.FirstName = oCallTemplate.FirstName
                    oNewCall.LastName = oCallTemplate.LastName
                    oNewCall.Email = oCallTemplate.Email
                    oNewCall.Phone = oCallTemplate.Phone
                    oNewCall.Division = oCallTemplate.Division
                    oNewCall.Department = oCallTemplate.Department
                    oNewCall.Location = oCallTemplate.Location
                    oNewCall.Computer = oCallTemplate.Computer
                    oNewCall.Username = oCallTemplate.Username
                    oNewCall.ReqCompanyID = oCallTemplate.ReqCompanyID
                    oNewCall.ReqCompanyIDGUID = oCallTemplate.ReqCompanyIDGUID
                    oNewCall.ReqContactID = oCallTemplate.ReqContactID
                    oNewCall.ReqContactIDGUID = oCallTemplate.ReqContactIDGUID
                    oNewCall.ReqCompanyName = oCallTemplate.ReqCompanyName
                    oNewCall.ReqFirstName = oCallTemplate.ReqFirstName
                    oNewCall.ReqLastName = oCallTemplate.ReqLastName
                    oNewCall.ReqEmail = oCallTemplate.ReqEmail
                    oNewCall.ReqPhone = oCallTemplate.ReqPhone
                    oNewCall.ReqDivision = oCallTemplate.ReqDivision
                    oNewCall.ReqDepartment = oCallTemplate.ReqDepartment
                    oNewCall.ReqLocation = oCallTemplate.ReqLocation
                    oNewCall.ReqComputer = oCallTemplate.ReqComputer
                    oNewCall.ReqUsername = oCallTemplate.ReqUsername

                    ' The queue, group and user names are looked up only to fill the audit text of
                    ' the new call.
                    Dim oQueueDetailsO As New QueueDetails
                    oQueueDetailsO.ConnectionString = strConnectionString
                    oQueueDetailsO.QueueID = oNewCall.QueueID
                    oQueueDetailsO.GetQueueDetails()
                    oNewCall.QueueName = oQueueDetailsO.QueueName

                    Dim oGroupDetailsO As New GroupDetails
                    oGroupDetailsO.ConnectionString = strConnectionString
                    oGroupDetailsO.GroupID = oNewCall.SkillGroupID
                    oGroupDetailsO.SetGroupDetails()
                    oNewCall.SkillGroupName = oGroupDetailsO.GroupName

                    Dim oUserDetailsO As New UserDetails
                    oUserDetailsO.ConnectionString = strConnectionString
                    oUserDetailsO.UserID = oNewCall.UserID
                    oUserDetailsO.GetUserDetails()
                    oNewCall.UserFirstName = oUserDetailsO.UserFirstName
                    oNewCall.UserLastName = oUserDetailsO.UserLastName

                    Dim oMailUtil As New MailUtil
                    oMailUtil.ConnectionString = strConnectionString
                    ' Problem and description are passed through ParseMailText for the region
                    ' before they appear in the audit text. They are parsed again after the call
                    ' is saved.
                    oNewCall.Problem = oMailUtil.ParseMailText(oNewCall.Problem, oGlobalSettings.Region, True)
                    oNewCall.Description = oMailUtil.ParseMailText(oNewCall.Description, oGlobalSettings.Region, True)

                    ' Each line pairs a configurable label from SysLabels with a value from the
                    ' new call; the key ids are turned into text by GetKey.
                    strAuditText = CStr(oGlobalSettings.SysLabels("SysLabel2")) & ": " & CStr(oNewCall.CallID) & "<br>" & _
                                  "Logged By: " & oNewCall.HDUserFullName & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel3")) & ": " & oNewCall.Problem & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel4")) & ": " & oNewCall.CallType & "<br>" & _
                                  "Received By: " & oNewCall.ReceivedBy & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel5")) & ": " & oNewCall.Description & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel6")) & ": " & oNewCall.SolutionType & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel7")) & ": " & oNewCall.Solution & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel8")) & ": " & oNewCall.QueueName & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel9")) & ": " & oNewCall.SkillGroupName & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel10")) & ": " & oNewCall.UserFirstName & " " & oNewCall.UserLastName & "<br>" & _
                                  "Urgency: " & oNewCall.Urgency & _
                                  "Risk: " & oNewCall.Risk & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel11")) & ": " & oNewCall.PriorityID & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel12")) & ": " & GetKey(1, oNewCall.Key1) & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel13")) & ": " & GetKey(2, oNewCall.Key2) & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel14")) & ": " & GetKey(3, oNewCall.Key3) & "<br>"
                    ' A Date compared with Nothing is compared with its default value, so the line
                    ' is left blank when no due date is set.
                    If Not oNewCall.DueDate = Nothing Then
                        strAuditText += "Due Date: " & CStr(oNewCall.DueDate) & "<br>"
                    Else
                        strAuditText += "Due Date: " & "<br>"
                    End If
                    If Not oNewCall.EstSolDate = Nothing Then
                        strAuditText += "Est Soln Date: " & CStr(oNewCall.EstSolDate) & "<br>"
                    Else
                        strAuditText += "Est Soln Date: " & "<br>"
                    End If
                    strAuditText += "Product Type: " & oNewCall.ProductType & _
                                  "Product: " & oNewCall.Product & _
                                  "Impact: " & oNewCall.Impact & _
                                  "Service Area: " & oNewCall.ServiceArea & _
                                  "Symptom Code: " & oNewCall.SymptomCode & _
                                  "Cause Code: " & oNewCall.CauseCode & _
                                  "Primary Requestor <br>" & _
                                  "Company: " & oNewCall.CompanyName & "<br>" & _
                                  "First Name: " & oNewCall.FirstName & "<br>" & _
                                  "Last Name: " & oNewCall.LastName & "<br>" & _
                                  "Email: " & oNewCall.Email & "<br>" & _
                                  "Phone: " & oNewCall.Phone & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel15")) & ": " & oNewCall.Division & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel16")) & ": " & oNewCall.Department & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel17")) & ": " & oNewCall.Location & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel18")) & ": " & oNewCall.Computer & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel19")) & ": " & oNewCall.Username & "<br>" & _
                                  "Secondary Requestor <br>" & _
                                  "Company: " & oNewCall.ReqCompanyName & "<br>" & _
                                  "First Name: " & oNewCall.ReqFirstName & "<br>" & _
                                  "Last Name: " & oNewCall.ReqLastName & "<br>" & _
                                  "Email: " & oNewCall.ReqEmail & "<br>" & _
                                  "Phone: " & oNewCall.ReqPhone & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel15")) & ": " & oNewCall.ReqDivision & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel16")) & ": " & oNewCall.ReqDepartment & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel17")) & ": " & oNewCall.ReqLocation & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel18")) & ": " & oNewCall.ReqComputer & "<br>" & _
                                  CStr(oGlobalSettings.SysLabels("SysLabel19")) & ": " & oNewCall.ReqUsername & "<br>"
                    ' Single quotes are doubled before the text goes to Update_AuditLog.
                    strAuditText = Replace(strAuditText, "'", "''")

                    ' Action type 20 records the creation. Its return value is the action count
                    ' later stored with the availability row. Only this call and the due date
                    ' entries of the update branch set intActionCount.
                    intActionCount = oAction.Update_AuditLog(intCallID, 0, intSiteID, 20, intReqUserID, strAuditText, "", "", "", "", oNewCall.Problem, "", "", 0, 0, 1, 1, strGeoLocation)
                Else
                    ' Loads the stored call so that each field taken from the template can be
                    ' compared with it.
                    oOldCall.ConnectionString = strConnectionString
                    oOldCall.CallID = intCallID
                    oOldCall.GetCallDetails()

                    oNewCall.ConnectionString = strConnectionString
                    oNewCall.CallID = intCallID
                    oNewCall.Problem = oCallTemplate.Problem
                    oNewCall.Description = oCallTemplate.Description
                    oNewCall.HDUserID = intReqUserID
                    ' Existing calls are moved to status 4, while new calls start at 1.
                    oNewCall.CallStatusID = 4
                    oNewCall.CallTypeID = oCallTemplate.CallTypeID
                    oNewCall.ReceivedByID = oCallTemplate.ReceivedByID
                    oNewCall.QueueID = oCallTemplate.QueueID
                    oNewCall.SkillGroupID = oCallTemplate.SkillGroupID
                    oNewCall.UserID = intUserID
                    oNewCall.UrgencyID = oCallTemplate.UrgencyID
                    oNewCall.RiskID = oCallTemplate.RiskID
                    oNewCall.PriorityID = oCallTemplate.PriorityID
                    oNewCall.Key1 = oCallTemplate.Key1
                    oNewCall.Key2 = oCallTemplate.Key2
                    oNewCall.Key3 = oCallTemplate.Key3
                    oNewCall.DueDate = CDate(strDueDate)
                    oNewCall.EstSolDate = Nothing
                    oNewCall.ProductTypeID = oCallTemplate.ProductTypeID
                    oNewCall.ProductID = oCallTemplate.ProductID
                    oNewCall.ImpactID = oCallTemplate.ImpactID
                    oNewCall.ServiceAreaID = oCallTemplate.ServiceAreaID
                    oNewCall.SymptomCodeID = oCallTemplate.SymptomCodeID
                    oNewCall.CauseCodeID = oCallTemplate.CauseCodeID
                    oNewCall.CompanyID = oCallTemplate.CompanyID
                    oNewCall.CompanyIDGUID = oCallTemplate.CompanyIDGUID
                    oNewCall.ContactID = oCallTemplate.ContactID
                    oNewCall.ContactIDGUID = oCallTemplate.ContactIDGUID
                    oNewCall.CompanyName = oCallTemplate.CompanyName
                    oNewCall.FirstName = oCallTemplate.FirstName
                    oNewCall.LastName = oCallTemplate.LastName
                    oNewCall.Email = oCallTemplate.Email
                    oNewCall.Phone = oCallTemplate.Phone
                    oNewCall.Division = oCallTemplate.Division
                    oNewCall.Department = oCallTemplate.Department
                    oNewCall.Location = oCallTemplate.Location
                    oNewCall.Computer = oCallTemplate.Computer
                    oNewCall.Username = oCallTemplate.Username
                    oNewCall.ReqCompanyID = oCallTemplate.ReqCompanyID
                    oNewCall.ReqCompanyIDGUID = oCallTemplate.ReqCompanyIDGUID
                    oNewCall.ReqContactID = oCallTemplate.ReqContactID
                    oNewCall.ReqContactIDGUID = oCallTemplate.ReqContactIDGUID
                    oNewCall.ReqCompanyName = oCallTemplate.ReqCompanyName
                    oNewCall.ReqFirstName = oCallTemplate.ReqFirstName
                    oNewCall.ReqLastName = oCallTemplate.ReqLastName
                    oNewCall.ReqEmail = oCallTemplate.ReqEmail
                    oNewCall.ReqPhone = oCallTemplate.ReqPhone
                    oNewCall.ReqDivision = oCallTemplate.ReqDivision
                    oNewCall.ReqDepartment = oCallTemplate.ReqDepartment
                    oNewCall.ReqLocation = oCallTemplate.ReqLocation
                    oNewCall.ReqComputer = oCallTemplate.ReqComputer
                    oNewCall.ReqUsername = oCallTemplate.ReqUsername

                    ' Each block below writes its own audit entry, with its own action type
                    ' number, and only when the old and new values differ. Unchanged fields
                    ' therefore leave no entry.
                    If oNewCall.Problem <> oOldCall.Problem Then
                        strUpdateMessage = CStr(oGlobalSettings.SysLabels("SysLabel3")) & " updated from<br><br>" & oOldCall.Problem & "<br><br>to<br><br>" & oNewCall.Problem
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 27, intReqUserID, strUpdateMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    If oNewCall.Description <> oOldCall.Description Then
                        strUpdateMessage = CStr(oGlobalSettings.SysLabels("SysLabel5")) & " updated from<br><br>" & oOldCall.Description & "<br><br>to<br><br>" & oNewCall.Description
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 28, intReqUserID, strUpdateMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    If oNewCall.CallTypeID <> oOldCall.CallTypeID Then
                        strUpdateMessage = CStr(oGlobalSettings.SysLabels("SysLabel4")) & " updated from " & oOldCall.CallType & " to " & oNewCall.CallType
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 1, intReqUserID, strUpdateMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    If oNewCall.ReceivedByID <> oOldCall.ReceivedByID Then
                        strUpdateMessage = "The " & CStr(oGlobalSettings.SysLabels("SysLabel1")) & " Received By has been updated from " & oOldCall.ReceivedBy & " to " & oNewCall.ReceivedBy
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 2, intReqUserID, strUpdateMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    If oNewCall.SolutionTypeID <> oOldCall.SolutionTypeID Then
                        strUpdateMessage = CStr(oGlobalSettings.SysLabels("SysLabel6")) & " updated from " & oOldCall.SolutionType & " to " & oNewCall.SolutionType
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 7, intReqUserID, strUpdateMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    If oNewCall.Solution <> oOldCall.Solution Then
                        strUpdateMessage = CStr(oGlobalSettings.SysLabels("SysLabel7")) & " updated from " & oOldCall.Solution & " to " & oNewCall.Solution
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 11, intReqUserID, strUpdateMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    If oNewCall.PriorityID <> oOldCall.PriorityID Then
                        strUpdateMessage = CStr(oGlobalSettings.SysLabels("SysLabel11")) & " updated from " & oOldCall.PriorityID.ToString & " to " & oNewCall.PriorityID.ToString
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 3, intReqUserID, strUpdateMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    ' Key texts are looked up only for a key that changed, and only to build the
                    ' message.
                    If oNewCall.Key1 <> oOldCall.Key1 Then
                        oOldCall.Key1Text = GetKey(1, oOldCall.Key1)
                        oNewCall.Key1Text = GetKey(1, oNewCall.Key1)
                        strUpdateMessage = CStr(oGlobalSettings.SysLabels("SysLabel12")) & " updated from " & oOldCall.Key1Text & " to " & oNewCall.Key1Text
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 4, intReqUserID, strUpdateMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    If oNewCall.Key2 <> oOldCall.Key2 Then
                        oOldCall.Key2Text = GetKey(2, oOldCall.Key2)
                        oNewCall.Key2Text = GetKey(2, oNewCall.Key2)
                        strUpdateMessage = CStr(oGlobalSettings.SysLabels("SysLabel13")) & " updated from " & oOldCall.Key2Text & " to " & oNewCall.Key2Text
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 4, intReqUserID, strUpdateMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    If oNewCall.Key3 <> oOldCall.Key3 Then
                        oOldCall.Key3Text = GetKey(3, oOldCall.Key3)
                        oNewCall.Key3Text = GetKey(3, oNewCall.Key3)
                        strUpdateMessage = CStr(oGlobalSettings.SysLabels("SysLabel14")) & " updated from " & oOldCall.Key3Text & " to " & oNewCall.Key3Text
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 4, intReqUserID, strUpdateMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    ' These entries reuse strAuditText; it is free here because the creation text
                    ' is built only in the other branch.
                    If oNewCall.UrgencyID <> oOldCall.UrgencyID Then
                        strAuditText = "Urgency updated from " & oOldCall.Urgency & " to " & oNewCall.Urgency
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 33, intReqUserID, strAuditText, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    If oNewCall.RiskID <> oOldCall.RiskID Then
                        strAuditText = "Risk updated from " & oOldCall.Risk & " to " & oNewCall.Risk
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 34, intReqUserID, strAuditText, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    If oNewCall.ProductTypeID <> oOldCall.ProductTypeID Then
                        strAuditText = "Product Type updated from " & oOldCall.ProductType & " to " & oNewCall.ProductType
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 35, intReqUserID, strAuditText, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    If oNewCall.ProductID <> oOldCall.ProductID Then
                        strAuditText = "Product updated from " & oOldCall.Product & " to " & oNewCall.Product
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 36, intReqUserID, strAuditText, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    If oNewCall.ImpactID <> oOldCall.ImpactID Then
                        strAuditText = "Impact updated from " & oOldCall.Impact & " to " & oNewCall.Impact
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 37, intReqUserID, strAuditText, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    If oNewCall.ServiceAreaID <> oOldCall.ServiceAreaID Then
                        strAuditText = "Service Area updated from " & oOldCall.ServiceArea & " to " & oNewCall.ServiceArea
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 38, intReqUserID, strAuditText, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    If oNewCall.SymptomCodeID <> oOldCall.SymptomCodeID Then
                        strAuditText = "Symptom Code updated from " & oOldCall.SymptomCode & " to " & oNewCall.SymptomCode
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 39, intReqUserID, strAuditText, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    If oNewCall.CauseCodeID <> oOldCall.CauseCodeID Then
                        strAuditText = "Cause Code updated from " & oOldCall.CauseCode & " to " & oNewCall.CauseCode
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 40, intReqUserID, strAuditText, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    ' Queue, skill group and user changes pass "Help Desk Notification" as an
                    ' extra argument. Both the old and new names are read fresh by id.
                    If oNewCall.QueueID <> oOldCall.QueueID Then
                        oOldCall.QueueName = Get_QueueName(oOldCall.QueueID)
                        oNewCall.QueueName = Get_QueueName(oNewCall.QueueID)
                        strUpdateMessage = CStr(oGlobalSettings.SysLabels("SysLabel8")) & " changed from " & oOldCall.QueueName & " to " & oNewCall.QueueName
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 8, intReqUserID, strUpdateMessage, "", "", "", "", "Help Desk Notification", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    If oNewCall.SkillGroupID <> oOldCall.SkillGroupID Then
                        oOldCall.SkillGroupName = Get_SkillGroupName(oOldCall.SkillGroupID)
                        oNewCall.SkillGroupName = Get_SkillGroupName(oNewCall.SkillGroupID)
                        strUpdateMessage = CStr(oGlobalSettings.SysLabels("SysLabel9")) & " changed from " & oOldCall.SkillGroupName & " to " & oNewCall.SkillGroupName
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 9, intReqUserID, strUpdateMessage, "", "", "", "", "Help Desk Notification", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    ' UserID differs when the status is recorded for a different user than the one
                    ' the call belongs to.
                    If oNewCall.UserID <> oOldCall.UserID Then
                        oOldCall.UserFullName = Get_UserFullName(oOldCall.UserID)
                        oNewCall.UserFullName = Get_UserFullName(oNewCall.UserID)
                        strUpdateMessage = CStr(oGlobalSettings.SysLabels("SysLabel20")) & " changed from " & oOldCall.UserFullName & " to " & oNewCall.UserFullName
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 10, intReqUserID, strUpdateMessage, "", "", "", "", "Help Desk Notification", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                    ' When a due date is set, an entry is always written, either as updated or as
                    ' confirmed. Its return value becomes intActionCount, which is what lets an
                    ' update reach the availability insert below.
                    If Not oNewCall.DueDate = Nothing Then
                        If oNewCall.DueDate <> oOldCall.DueDate Then
                            strUpdateMessage = "Due Date updated from " & oOldCall.DueDate.ToString & " to " & oNewCall.DueDate.ToString
                            intActionCount = oAction.Update_AuditLog(intCallID, 0, intSiteID, 5, intReqUserID, strUpdateMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                        Else
                            strUpdateMessage = "Due Date confirmed as " & oNewCall.DueDate.ToString
                            intActionCount = oAction.Update_AuditLog(intCallID, 0, intSiteID, 5, intReqUserID, strUpdateMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                        End If
                    End If
                    If Not oNewCall.EstSolDate = Nothing Then
                        If oNewCall.EstSolDate <> oOldCall.EstSolDate Then
                            strUpdateMessage = "Estimated Solution Date updated from " & oOldCall.EstSolDate.ToString & " to " & oNewCall.EstSolDate.ToString
                            oAction.Update_AuditLog(intCallID, 0, intSiteID, 6, intReqUserID, strUpdateMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                        End If
                    End If

                    ' If any one contact field differs, the whole old and new primary requestor
                    ' blocks go into a single entry, separated by plain line breaks rather than
                    ' <br>.
                    If (oNewCall.CompanyName <> oOldCall.CompanyName) Or (oNewCall.Username <> oOldCall.Username) Or (oNewCall.FirstName <> oOldCall.FirstName) Or (oNewCall.LastName <> oOldCall.LastName) Or (oNewCall.Email <> oOldCall.Email) Or (oNewCall.Phone <> oOldCall.Phone) Or (oNewCall.Division <> oOldCall.Division) Or (oNewCall.Department <> oOldCall.Department) Or (oNewCall.Location <> oOldCall.Location) Or (oNewCall.Computer <> oOldCall.Computer) Then
                        strUpdateMessage = "The Primary Requestor has been updated from " & vbCrLf & vbCrLf & _
                                           "Company: " & oOldCall.CompanyName & vbCrLf & _
                                           "First Name: " & oOldCall.FirstName & vbCrLf & _
                                           "LastName: " & oOldCall.LastName & vbCrLf & _
                                           "Email: " & oOldCall.Email & vbCrLf & _
                                           "Phone: " & oOldCall.Phone & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel15")) & ": " & oOldCall.Division & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel16")) & ": " & oOldCall.Department & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel17")) & ": " & oOldCall.Location & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel18")) & ": " & oOldCall.Computer & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel19")) & ": " & oOldCall.Username & vbCrLf & vbCrLf & _
                                           "To " & vbCrLf & vbCrLf & _
                                           "Company: " & oNewCall.CompanyName & vbCrLf & _
                                           "First Name: " & oNewCall.FirstName & vbCrLf & _
                                           "LastName: " & oNewCall.LastName & vbCrLf & _
                                           "Email: " & oNewCall.Email & vbCrLf & _
                                           "Phone: " & oNewCall.Phone & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel15")) & ": " & oNewCall.Division & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel16")) & ": " & oNewCall.Department & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel17")) & ": " & oNewCall.Location & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel18")) & ": " & oNewCall.Computer & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel19")) & ": " & oNewCall.Username & vbCrLf
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 12, intReqUserID, strUpdateMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If

                    ' The same rule as for the primary requestor, applied to the secondary
                    ' requestor fields.
                    If (oNewCall.ReqCompanyName <> oOldCall.ReqCompanyName) Or (oNewCall.ReqUsername <> oOldCall.ReqUsername) Or (oNewCall.ReqFirstName <> oOldCall.ReqFirstName) Or (oNewCall.ReqLastName <> oOldCall.ReqLastName) Or (oNewCall.ReqEmail <> oOldCall.ReqEmail) Or (oNewCall.ReqPhone <> oOldCall.ReqPhone) Or (oNewCall.ReqDivision <> oOldCall.ReqDivision) Or (oNewCall.ReqDepartment <> oOldCall.ReqDepartment) Or (oNewCall.ReqLocation <> oOldCall.ReqLocation) Or (oNewCall.ReqComputer <> oOldCall.ReqComputer) Then
                        strUpdateMessage = "The Secondary Requestor has been updated from " & vbCrLf & vbCrLf & _
                                           "Company: " & oOldCall.ReqCompanyName & vbCrLf & _
                                           "First Name: " & oOldCall.ReqFirstName & vbCrLf & _
                                           "LastName: " & oOldCall.ReqLastName & vbCrLf & _
                                           "Email: " & oOldCall.ReqEmail & vbCrLf & _
                                           "Phone: " & oOldCall.ReqPhone & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel15")) & ": " & oOldCall.ReqDivision & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel16")) & ": " & oOldCall.ReqDepartment & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel17")) & ": " & oOldCall.ReqLocation & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel18")) & ": " & oOldCall.ReqComputer & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel19")) & ": " & oOldCall.ReqUsername & vbCrLf & vbCrLf & _
                                           "To " & vbCrLf & vbCrLf & _
                                           "Company: " & oNewCall.ReqCompanyName & vbCrLf & _
                                           "First Name: " & oNewCall.ReqFirstName & vbCrLf & _
                                           "LastName: " & oNewCall.ReqLastName & vbCrLf & _
                                           "Email: " & oNewCall.ReqEmail & vbCrLf & _
                                           "Phone: " & oNewCall.ReqPhone & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel15")) & ": " & oNewCall.ReqDivision & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel16")) & ": " & oNewCall.ReqDepartment & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel17")) & ": " & oNewCall.ReqLocation & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel18")) & ": " & oNewCall.ReqComputer & vbCrLf & _
                                           CStr(oGlobalSettings.SysLabels("SysLabel19")) & ": " & oNewCall.ReqUsername & vbCrLf
                        oAction.Update_AuditLog(intCallID, 0, intSiteID, 13, intReqUserID, strUpdateMessage, "", "", "", "", "", "", "", 0, 0, 1, 1, strGeoLocation)
                    End If
                End If
                ' Saves the call, whether new or updated, before MailUtil reads it by id.
                oNewCall.SetCallDetails()

                Dim oMailUtil2 As New MailUtil
                oMailUtil2.ConnectionString = strConnectionString
                ' MailUtil reads the saved call by id. Problem and description are then parsed
                ' again and the call is saved a second time with the results.
                oMailUtil2.GetCallDetails(intCallID)
                oNewCall.Problem = oMailUtil2.ParseMailText(oNewCall.Problem, oGlobalSettings.Region, True)
                oNewCall.Description = oMailUtil2.ParseMailText(oNewCall.Description, oGlobalSettings.Region, True)
                oNewCall.SetCallDetails()

                ' No positive action count means neither the creation entry nor a due date entry
                ' returned one. In that case nothing is inserted and an error is shown instead.
                If intActionCount > 0 Then
                    Dim blnIsAvailableTemplate As Boolean = False
                    Dim intCount As Integer = 0
                    ' Linear search of the settings array. The unused 0 slots cannot match because
                    ' intTemplateID is non-zero here.
                    For intCount = 0 To aryAvailableTemplates.Length - 1
                        If aryAvailableTemplates(intCount) = intTemplateID Then
                            blnIsAvailableTemplate = True
                            Exit For
                        End If
                    Next
                    Dim strFieldString As String = String.Empty
                    Dim strValueString As String = String.Empty
                    strFieldString = "(RecordID, RecordTypeID, ActionCount, TemplateID, DueDate, Notes, IsAvailable)"
                    If blnIsAvailableTemplate Then
                        ' IsAvailable is 1 for templates whose typeid is 1 in the settings file
                        ' and 0 otherwise; hdnCurrentStatus carries the same choice as text.
                        strValueString = "(" & intCallID.ToString & ", 1, " & intActionCount & ", " & intTemplateID & ", '" & strDueDate & "', @Notes, 1)"
                        hdnCurrentStatus.Value = "Available"
                    Else
                        strValueString = "(" & intCallID.ToString & ", 1, " & intActionCount & ", " & intTemplateID & ", '" & strDueDate & "', @Notes, 0)"
                        hdnCurrentStatus.Value = "Away"
                    End If

                    Dim db As SqlDatabase = New SqlDatabase(strConnectionString)

                    Dim strSQL As String = "INSERT INTO tbl_UserAvailability " & strFieldString & " VALUES " & strValueString
                    Dim oCommand As DbCommand = db.GetSqlStringCommand(strSQL)
                    ' Notes go in as a parameter; appending "" turns a Nothing value into an empty
                    ' string.
                    db.AddInParameter(oCommand, "@Notes", DbType.String, txtNotes.Value & "")
                    db.ExecuteNonQuery(oCommand)
                    ' Set only after the availability row has been written.
                    hdnClose.Value = "1"
                Else
                    lblError.Text = "An error has occured while saving the record. Please try again..."
                End If
                oOldCall = Nothing
                oNewCall = Nothing
                oMailUtil2 = Nothing
                oDateTools = Nothing
            End If
            oSystemTools = Nothing
            oCallTemplate = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns "Not Assigned" when no queue has the id, an empty string when the name is NULL, and
    ''' the queue name otherwise.
    ''' </summary>
    Public Function Get_QueueName(ByVal intQueueID As Integer) As String
        Dim strSQL As String = String.Empty
        Dim strName As String = String.Empty

        strName = "Not Assigned"

        Dim db As SqlDatabase = New SqlDatabase(strConnectionString)

        strSQL = "SELECT QueueName From tbl_Queues Where QueueID = " & intQueueID.ToString
        Dim drItems As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        If drItems.Read Then
            If Not IsDBNull(drItems.Item("QueueName")) Then
                strName = CStr(drItems.Item("QueueName"))
            Else
                strName = ""
            End If
        End If
        drItems.Close()
        drItems = Nothing

        Return strName
    End Function
    ''' <summary>
    ''' Same pattern as Get_QueueName, for skill groups in tbl_Groups.
    ''' </summary>
    Public Function Get_SkillGroupName(ByVal intSkillGroupID As Integer) As String
        Dim strSQL As String = String.Empty
        Dim strName As String = String.Empty

        strName = "Not Assigned"

        Dim db As SqlDatabase = New SqlDatabase(strConnectionString)

        strSQL = "SELECT GroupName From tbl_Groups Where GroupID = " & intSkillGroupID.ToString
        Dim drItems As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        If drItems.Read Then
            If Not IsDBNull(drItems.Item("GroupName")) Then
                strName = CStr(drItems.Item("GroupName"))
            Else
                strName = ""
            End If
        End If
        drItems.Close()
        drItems = Nothing

        Return strName
    End Function
    ''' <summary>
    ''' Returns "Not Assigned" when no user row exists. Otherwise it returns the first name, a space
    ''' and the last name, leaving out either part that is NULL. A NULL first name with last name
    ''' Smith gives " Smith".
    ''' </summary>
    Public Function Get_UserFullName(ByVal intUserID As Integer) As String
        Dim strSQL As String = String.Empty
        Dim strName As String = String.Empty

        strName = "Not Assigned"

        Dim db As SqlDatabase = New SqlDatabase(strConnectionString)

        strSQL = "SELECT FirstName, LastName From tbl_Users Where UserID = " & intUserID.ToString
        Dim drItems As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        If drItems.Read Then
            strName = ""
            If Not IsDBNull(drItems.Item("FirstName")) Then
                strName = CStr(drItems.Item("FirstName"))
            End If
            If Not IsDBNull(drItems.Item("LastName")) Then
                strName += " " & CStr(drItems.Item("LastName"))
            End If
        End If
        drItems.Close()
        drItems = Nothing

        Return strName
    End Function

    ''' <summary>
    ''' Turns a key id into its text from one of three tables, chosen by level 1, 2 or 3. Id 0
    ''' returns "Unassigned" without a query, and so does an id with no matching row.
    ''' </summary>
    Public Function GetKey(ByVal intKeyLevel As Integer, ByVal intKeyID As Integer) As String
        Dim strSQL As String = String.Empty
        Dim strName As String = String.Empty
        Dim strField As String = String.Empty

        strName = "Unassigned"

        If intKeyID <> 0 Then
            Dim db As SqlDatabase = New SqlDatabase(strConnectionString)

            Select Case intKeyLevel
                Case 1
                    strSQL = "SELECT PrimaryKey FROM tbl_PrimaryKeys WHERE PrimaryKeyID = " & intKeyID.ToString
                    strField = "PrimaryKey"
                Case 2
                    strSQL = "SELECT SecondaryKey FROM tbl_SecondaryKeys WHERE SecondaryKeyID = " & intKeyID.ToString
                    strField = "SecondaryKey"
                Case 3
                    strSQL = "SELECT TertiaryKey FROM tbl_TertiaryKeys WHERE TertiaryKeyID = " & intKeyID.ToString
                    strField = "TertiaryKey"
            End Select
            Dim drItems As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
            If drItems.Read Then
                strName = CStr(drItems.Item(strField))
            End If
            drItems.Close()
            drItems = Nothing
        End If

        Return strName
    End Function

    ''' <summary>
    ''' Computes a due date Duration working minutes after now. It counts only the queue's daily
    ''' window from StartHour:StartMin to EndHour:EndMin, and, when OnlyWeekdays is set, only Monday
    ''' to Friday. It returns the date in the region's display format, or an empty string when the
    ''' queue row is missing, any time column is NULL, or Duration is not positive.
    ''' </summary>
    Public Function CalcDueDate(ByVal intQueueID As Integer, ByVal Duration As Integer) As String
        Dim DefaultDate As Date = Now
        Dim intRegion As Integer = oGlobalSettings.Region
        Dim SLA As Integer = 0
        Dim StartTime As Integer = 0
        Dim EndTime As Integer = 0
        Dim numMins As Integer = 0
        Dim NewDay As Integer = 0
        Dim StartCountAt As Integer = 0
        Dim DateHours As Integer = 0
        Dim DateMins As Integer = 0
        Dim DatePeriod As Integer = 0
        Dim RunningMins As Integer = 0
        Dim NewDefaultDate As Date
        Dim strDueDate As String = String.Empty
        Dim found As Boolean = False
        Dim DayCount As Integer = 0
        Dim strSQL As String
        Dim intStartHour As Integer = -1
        Dim intStartMin As Integer = -1
        Dim intEndHour As Integer = -1
        Dim intEndMin As Integer = -1
        ' A NULL or missing OnlyWeekdays counts as true, so weekends are skipped by default.
        Dim blnOnlyWeekdays As Boolean = True
        Dim intDurationMins As Integer = -1

        Dim db As SqlDatabase = New SqlDatabase(strConnectionString)

        strSQL = "SELECT StartHour, StartMin, EndHour, EndMin, OnlyWeekdays FROM tbl_Queues WHERE QueueID = " & intQueueID.ToString
        Dim drItems As SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        If drItems.Read Then
            If Not IsDBNull(drItems.Item("StartHour")) Then
                intStartHour = CInt(drItems.Item("StartHour"))
            End If
            If Not IsDBNull(drItems.Item("StartMin")) Then
                intStartMin = CInt(drItems.Item("StartMin"))
            End If
            If Not IsDBNull(drItems.Item("EndHour")) Then
                intEndHour = CInt(drItems.Item("EndHour"))
            End If
            If Not IsDBNull(drItems.Item("EndMin")) Then
                intEndMin = CInt(drItems.Item("EndMin"))
            End If
            If Not IsDBNull(drItems.Item("OnlyWeekdays")) Then
                blnOnlyWeekdays = CBool(drItems.Item("OnlyWeekdays"))
            End If
        End If
        drItems.Close()
        drItems = Nothing

        ' All four time columns must be present for the duration to be used; otherwise
        ' intDurationMins stays -1 and the result is empty.
        If (Not intStartHour = -1) And (Not intStartMin = -1) And (Not intEndHour = -1) And (Not intEndMin = -1) Then
            intDurationMins = Duration
        End If

        If Not intDurationMins = -1 Then

            SLA = intDurationMins
            ' Times are minutes since midnight. For example, 09:00 to 17:30 gives StartTime 540,
            ' EndTime 1050 and numMins 510 working minutes a day.
            StartTime = (intStartHour * 60) + intStartMin
            EndTime = (intEndHour * 60) + intEndMin
            numMins = (EndTime - StartTime)
            ' Weekday numbers Sunday as 1 and Saturday as 7 by default, so 2 to 6 are Monday to
            ' Friday.
            NewDay = Weekday(DefaultDate)
            If SLA > 0 Then
                StartCountAt = 0
                ' Today counts only when it is a working day. Otherwise StartCountAt stays 0 and
                ' the whole SLA carries over to later days.
                If (Not blnOnlyWeekdays) Or (NewDay >= 2 And NewDay <= 6) Then
                    DateHours = Hour(DefaultDate)
                    DateMins = Minute(DefaultDate)
                    DatePeriod = 0
                    ' The 12-hour split adds 720 back, so DatePeriod ends up as minutes since
                    ' midnight; 14:30 gives 2*60+30+720 = 870.
                    If DateHours > 12 Then
                        DateHours -= 12
                        DatePeriod = (12 * 60)
                    End If
                    DatePeriod += ((DateHours * 60) + DateMins)
                    ' Inside the window, what is left of today's window is available; EndTime 1020
                    ' at 870 leaves 150 minutes. After the window nothing is left today and
                    ' StartCountAt stays 0.
                    If (DatePeriod >= StartTime And DatePeriod <= EndTime) Then
                        StartCountAt = EndTime - DatePeriod
                    End If
                    ' Before the window, the whole day's window is available and counting starts
                    ' at StartTime.
                    If (DatePeriod < StartTime) Then
                        StartCountAt = EndTime - StartTime
                        DatePeriod = StartTime
                    End If
                End If
                ' The minutes still needed after today; zero or less means the due time falls
                ' today.
                RunningMins = (SLA - StartCountAt)

                If RunningMins <= 0 Then
                    ' Due today at DatePeriod + SLA. With window 540-1020, time now 870 and SLA
                    ' 60, RunningMins is 60 - 150 = -90, the due time is 930, and it shows as
                    ' 03:30:00 PM for a non-negative region.
                    strDueDate = Year(DefaultDate) & "-" & Month(DefaultDate).ToString("00") & "-" & Day(DefaultDate).ToString("00") & " " & MinsToTime(DatePeriod + SLA, intRegion)
                End If

                ' numMins > 0 keeps the loop finite. Each working day removes one full window
                ' until the remainder fits within a single day.
                If RunningMins > 0 AndAlso numMins > 0 Then
                    found = False
                    DayCount = 0
                    Do
                        NewDay = (NewDay + 1)
                        DayCount += 1
                        ' Wraps from Saturday (7) back to Sunday (1) so the weekday test keeps
                        ' working across weeks.
                        If NewDay = 8 Then
                            NewDay = 1
                        End If
                        If (Not blnOnlyWeekdays) Or (NewDay >= 2 And NewDay <= 6) Then
                            RunningMins -= numMins
                            If RunningMins <= 0 Then
                                ' When a day's window covers the remainder, the subtraction is
                                ' undone so RunningMins becomes the minutes into that day's
                                ' window. With a 480-minute window and 450 minutes left, the next
                                ' weekday gives -30, which is restored to 450, so the due time is
                                ' 540+450 = 990, or 04:30 PM.
                                RunningMins += numMins
                                found = True
                            End If
                        End If
                    Loop Until found = True
                    ' DayCount includes skipped weekend days, so the date moves forward by
                    ' calendar days.
                    NewDefaultDate = DateAdd("d", DayCount, DefaultDate)
                    strDueDate = Year(NewDefaultDate) & "-" & Month(NewDefaultDate).ToString("00") & "-" & Day(NewDefaultDate).ToString("00") & " " & MinsToTime(StartTime + RunningMins, intRegion)
                ElseIf RunningMins > 0 Then
                    ' A window of zero or negative length cannot take up any minutes, so the SLA
                    ' is simply added to the current time.
                    strDueDate = DefaultDate.AddMinutes(SLA).ToString("yyyy-MM-dd HH:mm:ss")
                End If
            End If
        End If

        Dim oDateTools As New DateFormatTools(strConnectionString)
        oDateTools.Region = intRegion
        ' Only a string that parses as a date is reformatted; an empty result passes through
        ' unchanged.
        If IsDate(strDueDate) Then
            strDueDate = oDateTools.DisplayFormat(CDate(strDueDate), True)
        End If
        oDateTools = Nothing

        CalcDueDate = strDueDate
    End Function
    ''' <summary>
    ''' Formats minutes since midnight as hh:mm:00. A region of 0 or more gets a 12-hour clock with
    ''' AM or PM, and a negative region gets a 24-hour clock with no suffix.
    ''' </summary>
    Private Function MinsToTime(ByVal intNumMins As Integer, ByVal intRegion As Integer) As String
        Dim intHours As Integer = 0
        Dim intMins As Integer = 0
        Dim strSuffix As String = String.Empty

        intHours = 0
        intMins = 0
        ' Int rounds the division down; 990 gives 16 hours and 30 minutes.
        intHours = Int(intNumMins / 60)
        intMins = (intNumMins - (intHours * 60))

        If intRegion >= 0 Then
            ' Hour 12 stays 12 with PM, and hours 13 to 23 drop by 12. Hours under 12, including
            ' 0, keep their value with AM, so midnight shows as 00.
            If intHours >= 12 Then
                strSuffix = " PM"
                If intHours > 12 Then
                    intHours = intHours - 12
                End If
            Else
                strSuffix = " AM"
            End If
        End If

        MinsToTime = intHours.ToString("00") & ":" & intMins.ToString("00") & ":00" & strSuffix
    End Function
End Class
