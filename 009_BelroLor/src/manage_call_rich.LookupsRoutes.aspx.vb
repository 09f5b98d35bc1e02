' Serves a call-management page with lookup, logging and form-linking helpers that share fields of
' the page class such as strSQL, strConnect, oGlobalSettings, vBillingModule and dsPhoneRoutes.
' Name lookups read one row by ID and fall back to "Not Assigned" when nothing matches. Billing
' work is handed to vBillingModule. A phone-route XML tree is walked by GetRoute, which sets route
' settings fields and passes each "item" element to GetRouteProperties, which adds one row to the
' first table of dsPhoneRoutes. That table must already have the key, template, userentrytype,
' showcontacts, showkbkeysets and nocall columns before GetRoute runs.
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System
Imports System.Security.Principal
Imports System.Linq
Imports System.Xml
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MailBee
Imports MailBee.Global
Imports MailBee.Mime
Imports MailBee.ImapMail
Imports MailBee.SmtpMail
Imports System.Windows.Forms
Imports System.Web.Mail
Imports Microsoft.VisualBasic
Imports evohtmltopdf
Imports AlreRen.versaCaptcha
Imports AlreRen.belroLor.Library

Partial Class manage_call_rich
    Inherits System.Web.UI.Page

#Region "Variables"

#End Region
#Region "Functions"
    ''' <summary>
    ''' Returns "Not Assigned" when no tbl_Groups row has the ID, an empty string when the row
    ''' exists but GroupName is null, and otherwise the stored name. Only the first row read is
    ''' used.
    ''' </summary>
    Public Function [Get_SkillGroupName](intSkillGroupID As Integer) As String
        Dim strGroupName As String = String.Empty

        strGroupName = "Not Assigned"

        Dim vdb As New SqlDatabase(strConnect)

        strSQL = "SELECT GroupName From tbl_Groups Where GroupID = " & intSkillGroupID.ToString
        Dim vDR As SqlDataReader = DirectCast(vdb.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        If (vDR.Read) Then
            If Not IsDBNull(vDR("GroupName")) Then
                strGroupName = CStr(vDR("GroupName"))
            Else
                strGroupName = ""
            End If
        End If
        vDR.Close()
        vDR = Nothing

        Return strGroupName
    End Function

    ''' <summary>
    ''' Returns "Not Assigned" only when no user row exists. Otherwise the name is built from the
    ''' first row's columns: "Ann" and "Lee" give "Ann Lee", a null FirstName with "Lee" gives "
    ''' Lee" with a leading space, and "Ann" with a null LastName gives "Ann".
    ''' </summary>
    Public Function [Get_UserFullName](intUserID As Integer) As String
        Dim strUserFullName As String = String.Empty

        strUserFullName = "Not Assigned"

        Dim vdb As New SqlDatabase(strConnect)

        strSQL = "SELECT FirstName, LastName From tbl_Users Where UserID = " & intUserID.ToString
        Dim vDR As SqlDataReader = DirectCast(vdb.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)
        If (vDR.Read) Then
            ' Clearing here means a found user whose names are both null yields an empty string
            ' rather than "Not Assigned".
            strUserFullName = ""
            If Not IsDBNull(vDR("FirstName")) Then
                strUserFullName = CStr(vDR("FirstName"))
            End If
            If Not IsDBNull(vDR("LastName")) Then
                strUserFullName = strUserFullName & " " & CStr(vDR("LastName"))
            End If
        End If
        vDR.Close()
        vDR = Nothing

        Return strUserFullName
    End Function

    ''' <summary>
    ''' The read-only switch is applied before the display call, so the module is already frozen
    ''' when it fills in the details. The result is whatever the module's display call returns.
    ''' </summary>
    Public Function Display_BillingDetails1(objCallDetails As CallDetails) As Boolean
        If oGlobalSettings.CallBillingReadOnly = True Then
            'Freeze Billing Area
            vBillingModule.SetReadOnly()
        End If

        Return vBillingModule.Display_BillingDetails(objCallDetails, oGlobalSettings)
    End Function
    ''' <summary>
    ''' Hands the update to the billing module, with a fixed 0 as the first argument and the given
    ''' site ID.
    ''' </summary>
    Public Function Update_BillingDetails1(objCallDetails As CallDetails, intSiteID As Integer) As Boolean
        Return vBillingModule.Update_BillingDetails(0, objCallDetails, oGlobalSettings, intSiteID)
    End Function

    ''' <summary>
    ''' Inserts one row into tbl_PhoneRouteLogs. Integers and the three flags are written straight
    ''' into the SQL text, while the five free-text values go in as parameters.
    ''' </summary>
    Private Sub SetPhoneRouteLog(intUserEntryMode As Integer, strUserEntry As String, strKeyPress As String, strCallerID As String, intCallID As Integer, intPhoneRouteTemplateID As Integer, strPhoneLocation As String, strPhoneLanguage As String, blnShowContacts As Boolean, blnShowKBKeySets As Boolean, blnNoCall As Boolean)
        Dim vKey As String = String.Empty
        Dim vValue As String = String.Empty
        Dim vSQL As String = String.Empty

        ' The column order here must match the order in which values are appended to vValue below.
        vKey = "(DateEntered, UserEntryMode, UserEntry, KeyPress, CallerID, Location, Language, CallID, TemplateID, ShowContacts, ShowKBKeySets, NoCall)"
        ' DateEntered is the web server's local time at the moment of logging, formatted as
        ' year/month/day with a 24-hour clock.
        vValue = "('" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', " & intUserEntryMode.ToString & ", @UserEntry, @KeyPress, @CallerID, @Location, @Language, " & intCallID.ToString & ", " & intPhoneRouteTemplateID.ToString & ", "
        ' Each Boolean flag becomes a literal 1 or 0, so the value list ends up like "..., 1, 0,
        ' 0)".
        If blnShowContacts = True Then
            vValue &= "1, "
        Else
            vValue &= "0, "
        End If
        If blnShowKBKeySets = True Then
            vValue &= "1, "
        Else
            vValue &= "0, "
        End If
        If blnNoCall = True Then
            vValue &= "1"
        Else
            vValue &= "0"
        End If
        vValue &= ")"

        vSQL = "INSERT INTO tbl_PhoneRouteLogs " & vKey & " VALUES " & vValue

        Dim vdb As New SqlDatabase(strConnect)
        Dim vCmd As DbCommand = vdb.GetSqlStringCommand(vSQL)
        ' A Nothing argument is stored as an empty string, so these columns are never sent a null.
        vdb.AddInParameter(vCmd, "@UserEntry", DbType.String, If(strUserEntry, ""))
        vdb.AddInParameter(vCmd, "@KeyPress", DbType.String, If(strKeyPress, ""))
        vdb.AddInParameter(vCmd, "@CallerID", DbType.String, If(strCallerID, ""))
        vdb.AddInParameter(vCmd, "@Location", DbType.String, If(strPhoneLocation, ""))
        vdb.AddInParameter(vCmd, "@Language", DbType.String, If(strPhoneLanguage, ""))
        Dim intRowsAffected As Integer = vdb.ExecuteNonQuery(vCmd)
    End Sub

    ''' <summary>
    ''' Walks the XML recursively. Elements named exactly "item" become route rows and are not
    ''' walked further here. The setting names are matched case-insensitively through ToUpper, so
    ''' "Item" in a different case is not treated as a route and is recursed into instead. If a
    ''' setting appears more than once, the last one read wins. intLevel is only passed down and
    ''' does not change what is read.
    ''' </summary>
    Private Sub GetRoute(objNodeList As XmlNodeList, intLevel As Integer)
        For Each objNode As XmlNode In objNodeList
            Select Case objNode.Name
                Case "item"
                    GetRouteProperties(objNode.ChildNodes)
                Case Else
                    Select Case objNode.Name.ToUpper
                        Case "ROUTECRMBASEURL"
                            ' InnerXml returns markup, not text, so an ampersand written as &amp;
                            ' in the file stays as &amp; here.
                            strRouteCRMBaseURL = objNode.InnerXml
                        ' A numeric value such as "7" is stored as 7. A non-numeric or empty value
                        ' resets the length to 0.
                        Case "ROUTEKEYPRESSREJECTLENGTH"
                            If IsNumeric(objNode.InnerXml) Then
                                intRouteKeyPressRejectLength = CInt(objNode.InnerXml)
                            Else
                                intRouteKeyPressRejectLength = 0
                            End If
                        Case "ROUTECONTACTQUERY1"
                            strRouteContactQuery1 = objNode.InnerXml
                        Case "ROUTECONTACTQUERY2"
                            strRouteContactQuery2 = objNode.InnerXml
                        Case "ROUTECONTACTQUERY3"
                            strRouteContactQuery3 = objNode.InnerXml
                        Case "ROUTECONTACTQUERY4"
                            strRouteContactQuery4 = objNode.InnerXml
                        Case Else
                            ' Text and other leaf nodes have no children, so unrecognised leaves
                            ' are skipped silently.
                            If objNode.HasChildNodes Then
                                intLevel = intLevel + 1
                                GetRoute(objNode.ChildNodes, intLevel)
                            End If
                    End Select
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Child element names are matched case-sensitively and in lowercase, and a repeated child
    ''' overwrites the earlier value. Each numeric column falls back to 0 when its child is missing
    ''' or non-numeric. For example, key "1" with template "x" adds a row with template 0.
    ''' </summary>
    Private Sub GetRouteProperties(objNodeList As XmlNodeList)
        Dim objNode As XmlNode
        Dim strKey As String = String.Empty
        Dim strTemplate As String = String.Empty
        Dim strUserEntryType As String = String.Empty
        Dim strShowContacts As String = String.Empty
        Dim strShowKBKeySets As String = String.Empty
        Dim strNoCall As String = String.Empty

        For Each objNode In objNodeList
            If objNode.Name = "key" Then strKey = objNode.InnerXml
            If objNode.Name = "template" Then strTemplate = objNode.InnerXml
            If objNode.Name = "userentrytype" Then strUserEntryType = objNode.InnerXml
            If objNode.Name = "showcontacts" Then strShowContacts = objNode.InnerXml
            If objNode.Name = "showkbkeysets" Then strShowKBKeySets = objNode.InnerXml
            If objNode.Name = "nocall" Then strNoCall = objNode.InnerXml
        Next
        ' A route row is added only when both key and template are non-empty. Items missing either
        ' one are dropped without notice.
        If strKey <> "" And strTemplate <> "" Then
            Dim objRow As DataRow
            objRow = dsPhoneRoutes.Tables(0).NewRow
            objRow.Item("key") = strKey
            If IsNumeric(strTemplate) Then
                objRow.Item("template") = CInt(strTemplate)
            Else
                objRow.Item("template") = 0
            End If
            If IsNumeric(strUserEntryType) Then
                objRow.Item("userentrytype") = CInt(strUserEntryType)
            Else
                objRow.Item("userentrytype") = 0
            End If
            If IsNumeric(strShowContacts) Then
                objRow.Item("showcontacts") = CInt(strShowContacts)
            Else
                objRow.Item("showcontacts") = 0
            End If
            If IsNumeric(strShowKBKeySets) Then
                objRow.Item("showkbkeysets") = CInt(strShowKBKeySets)
            Else
                objRow.Item("showkbkeysets") = 0
            End If
            If IsNumeric(strNoCall) Then
                objRow.Item("nocall") = CInt(strNoCall)
            Else
                objRow.Item("nocall") = 0
            End If
            dsPhoneRoutes.Tables(0).Rows.Add(objRow)
        End If
    End Sub
    ''' <summary>
    ''' Lists the forms attached to a template for record type 1, joined to their form names. Rows
    ''' are sorted by form name and then by newest InstanceID first. The result table is renamed
    ''' "CallForms" for callers.
    ''' </summary>
    Public Function [Get_CallTemplateForms](intTemplateID As Integer) As DataSet
        Dim ds As New DataSet()

        strSQL = "SELECT dbo.tbl_RecordTemplatesForms.TemplateID, dbo.tbl_RecordTemplatesForms.RecordTypeID, dbo.tbl_RecordTemplatesForms.FormID, dbo.tbl_RecordTemplatesForms.InstanceID, dbo.tbl_VFCTForms.FormName FROM dbo.tbl_RecordTemplatesForms INNER JOIN dbo.tbl_VFCTForms ON dbo.tbl_RecordTemplatesForms.FormID = dbo.tbl_VFCTForms.FormID WHERE(dbo.tbl_RecordTemplatesForms.RecordTypeID = 1 And dbo.tbl_RecordTemplatesForms.TemplateID = " & intTemplateID.ToString & ") ORDER BY dbo.tbl_VFCTForms.FormName, dbo.tbl_RecordTemplatesForms.InstanceID DESC"
        ds = (New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)).ExecuteDataSet(CommandType.Text, strSQL)
        ds.Tables(0).TableName = "CallForms"

        Return ds
    End Function

    ''' <summary>
    ''' Both inserts use the FCTDSN connection, not strConnect. It returns True when the two inserts
    ''' together affected at least one row. Any exception returns False. The two statements run as
    ''' separate commands, so an exception in the second leaves the tbl_RecordForms row in place.
    ''' </summary>
    Public Function AddFormToCall(intRecordID As Integer, intRecordTypeID As Integer, intFormID As Integer) As Boolean
        Dim bRes As Boolean = False

        Try
            Dim intRowsAffected As Integer = 0
            Dim intInstanceID As Integer = 0

            Dim oFormDetails As New FormDetails()
            oFormDetails.ConnectionString = oGlobalSettings.FCTDSN
            ' The instance ID is taken once here so that the record link and the form status row
            ' share the same InstanceID.
            intInstanceID = oFormDetails.GetNextInstanceID(intFormID)

            strSQL = "INSERT INTO tbl_RecordForms (RecordID, RecordTypeID, FormID, InstanceID) VALUES (" & intRecordID.ToString & ", " & intRecordTypeID.ToString & ", " & intFormID.ToString & ", " & intInstanceID.ToString & ")"

            Dim vdb As New SqlDatabase(oGlobalSettings.FCTDSN)
            intRowsAffected = vdb.ExecuteNonQuery(CommandType.Text, strSQL)

            'add / update form 
            strSQL = "INSERT INTO tbl_VFCTFormStatus (FormID, ResponseID, DateEntered, LastUpdated, InstanceID) VALUES (" & intFormID.ToString & ", " & intRecordID & ", '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', " & intInstanceID.ToString & ")"
            intRowsAffected += vdb.ExecuteNonQuery(CommandType.Text, strSQL)

            If intRowsAffected > 0 Then
                bRes = True
            Else
                bRes = False
            End If

            vdb = Nothing
        Catch ex As Exception
            bRes = False
        End Try

        Return bRes
    End Function
#End Region
#Region "property"
    Public Property DefaultTab() As String
        Get
            Return _strDefaultTab
        End Get
        Set(value As String)
            _strDefaultTab = value
        End Set
    End Property
#End Region
End Class
