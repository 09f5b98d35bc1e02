' Reads phone-route settings from an XML node tree, logs routing decisions and attaches forms to
' call records. GetRoute walks the tree depth-first. It passes each "item" element to
' GetRouteProperties, which turns the key, template and flag values into a row on the first table
' of dsPhoneRoutes, and it copies the named setting elements into class-level route fields.
' SetPhoneRouteLog writes one row to tbl_PhoneRouteLogs. Get_CallTemplateForms lists the forms set
' up for a template. AddFormToCall writes a tbl_RecordForms row and a tbl_VFCTFormStatus row that
' share one newly issued instance ID.
Imports System.Data
Imports System.Data.Common
Imports System.Xml
imports System.Net.Http
imports Microsoft.WindowsAzure.Storage
imports Microsoft.WindowsAzure.Storage.Blob
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Public Class manage_call_lite
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Passes straight through to _strDefaultTab, with no check on the value assigned.
    ''' </summary>
    Public Property DefaultTab() As String
        Get
            Return _strDefaultTab
        End Get
        Set(ByVal value As String)
            _strDefaultTab = value
        End Set
    End Property


    ''' <summary>
    ''' Builds a single INSERT in which the integers and booleans are written into the SQL text as
    ''' literals, while the five free-text values go in as parameters; for example ShowContacts
    ''' True, ShowKBKeySets False, NoCall False ends the value list with "1, 0, 0)".
    ''' </summary>
    Private Sub SetPhoneRouteLog(intUserEntryMode As Integer, strUserEntry As String, strKeyPress As String, strCallerID As String, intCallID As Integer, intPhoneRouteTemplateID As Integer, strPhoneLocation As String, strPhoneLanguage As String, blnShowContacts As Boolean, blnShowKBKeySets As Boolean, blnNoCall As Boolean)

        Dim strFields As String = String.Empty

        Dim strValues As String = String.Empty
        Dim strSQL As String = String.Empty

        strFields = "(DateEntered, UserEntryMode, UserEntry, KeyPress, CallerID, Location, Language, CallID, TemplateID, ShowContacts, ShowKBKeySets, NoCall)"

        ' The value list must keep the same twelve-column order as strFields; DateEntered is the
        ' server's local time, written as a quoted yyyy/MM/dd HH:mm:ss string.
        strValues = "('" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', " & intUserEntryMode.ToString & ", @UserEntry, @KeyPress, @CallerID, @Location, @Language, " & intCallID.ToString & ", " & intPhoneRouteTemplateID.ToString & ", "
        If blnShowContacts Then
            strValues &= "1, "
        Else
            strValues &= "0, "
        End If
        If blnShowKBKeySets Then
            strValues &= "1, "
        Else
            strValues &= "0, "
        End If
        If blnNoCall Then
            strValues &= "1"
        Else
            strValues &= "0"
        End If
        strValues &= ")"

        strSQL = "INSERT INTO tbl_PhoneRouteLogs " & strFields & " VALUES " & strValues
        Dim db As New SqlDatabase(strConnect)
        Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
        ' A Nothing argument is stored as an empty string, so every text parameter carries a
        ' value.
        db.AddInParameter(cmd, "@UserEntry", DbType.String, If(strUserEntry, String.Empty))
        db.AddInParameter(cmd, "@KeyPress", DbType.String, If(strKeyPress, String.Empty))
        db.AddInParameter(cmd, "@CallerID", DbType.String, If(strCallerID, String.Empty))
        db.AddInParameter(cmd, "@Location", DbType.String, If(strPhoneLocation, String.Empty))
        db.AddInParameter(cmd, "@Language", DbType.String, If(strPhoneLanguage, String.Empty))
        ' The affected-row count is ignored, and any database exception reaches the caller
        ' unhandled.
        db.ExecuteNonQuery(cmd)

    End Sub

    ''' <summary>
    ''' Element names are matched in two ways: "item" must match exactly in lower case, while the
    ''' setting names are compared upper-cased, so "routecrmbaseurl" and "RouteCRMBaseURL" both
    ''' match; a setting that appears twice keeps the last value read.
    ''' </summary>
    Private Sub GetRoute(objNodeList As XmlNodeList, intLevel As Integer)

        For Each xNode As XmlNode In objNodeList
            If xNode.Name = "item" Then
                ' The children of an item are not searched further for settings or nested items.
                GetRouteProperties(xNode.ChildNodes)
            Else
                Select Case xNode.Name.ToUpper
                    Case "ROUTECRMBASEURL"
                        strRouteCRMBaseURL = xNode.InnerXml
                    Case "ROUTEKEYPRESSREJECTLENGTH"
                        ' Text that is not numeric, such as "abc", sets the reject length to 0
                        ' rather than failing.
                        If IsNumeric(xNode.InnerXml) Then
                            intRouteKeyPressRejectLength = xNode.InnerXml
                        Else
                            intRouteKeyPressRejectLength = 0
                        End If
                    Case "ROUTECONTACTQUERY1"
                        strRouteContactQuery1 = xNode.InnerXml
                    Case "ROUTECONTACTQUERY2"
                        strRouteContactQuery2 = xNode.InnerXml
                    Case "ROUTECONTACTQUERY3"
                        strRouteContactQuery3 = xNode.InnerXml
                    Case "ROUTECONTACTQUERY4"
                        strRouteContactQuery4 = xNode.InnerXml
                    Case Else
                        ' Unrecognised elements that have no children are skipped; elements with
                        ' children are searched recursively, and intLevel rises once for each such
                        ' container in this call.
                        If xNode.HasChildNodes Then
                            intLevel += 1
                            GetRoute(xNode.ChildNodes, intLevel)
                        End If
                End Select
            End If
        Next

    End Sub

    ''' <summary>
    ''' Collects child values by exact lower-case element name, with later duplicates overwriting
    ''' earlier ones, then adds a row only when both key and template are present.
    ''' </summary>
    Private Sub GetRouteProperties(objNodeList As XmlNodeList)
        Dim xNode1 As XmlNode
        Dim strKey As String = String.Empty
        Dim strTemplate As String = String.Empty
        Dim strUserEntryType As String = String.Empty
        Dim strShowContacts As String = String.Empty
        Dim strShowKBKeySets As String = String.Empty
        Dim strNoCall As String = String.Empty
        Dim intParsed As Integer = 0

        For Each xNode1 In objNodeList
            If xNode1.Name = "key" Then strKey = xNode1.InnerXml
            If xNode1.Name = "template" Then strTemplate = xNode1.InnerXml
            If xNode1.Name = "userentrytype" Then strUserEntryType = xNode1.InnerXml
            If xNode1.Name = "showcontacts" Then strShowContacts = xNode1.InnerXml
            If xNode1.Name = "showkbkeysets" Then strShowKBKeySets = xNode1.InnerXml
            If xNode1.Name = "nocall" Then strNoCall = xNode1.InnerXml
        Next
        ' An item with key "1" but no template element is dropped entirely, while one with
        ' template "x" is kept with template stored as 0.
        If strKey <> "" And strTemplate <> "" Then
            Dim drPhoneRoute As DataRow
            drPhoneRoute = dsPhoneRoutes.Tables(0).NewRow
            drPhoneRoute("key") = strKey
            ' Each numeric column falls back to 0 when its text is missing or not an integer, so
            ' "12" is stored as 12 and "" as 0.
            If Integer.TryParse(strTemplate, intParsed) Then
                drPhoneRoute("template") = Convert.ToInt32(strTemplate)
            Else
                drPhoneRoute("template") = 0
            End If
            If Integer.TryParse(strUserEntryType, intParsed) Then
                drPhoneRoute("userentrytype") = Convert.ToInt32(strUserEntryType)
            Else
                drPhoneRoute("userentrytype") = 0
            End If
            If Integer.TryParse(strShowContacts, intParsed) Then
                drPhoneRoute("showcontacts") = Convert.ToInt32(strShowContacts)
            Else
                drPhoneRoute("showcontacts") = 0
            End If
            If Integer.TryParse(strShowKBKeySets, intParsed) Then
                drPhoneRoute("showkbkeysets") = Convert.ToInt32(strShowKBKeySets)
            Else
                drPhoneRoute("showkbkeysets") = 0
            End If
            If Integer.TryParse(strNoCall, intParsed) Then
                drPhoneRoute("nocall") = Convert.ToInt32(strNoCall)
            Else
                drPhoneRoute("nocall") = 0
            End If
            ' Tables(0) must already have the key, template, userentrytype, showcontacts,
            ' showkbkeysets and nocall columns, otherwise the column assignments above throw.
            dsPhoneRoutes.Tables(0).Rows.Add(drPhoneRoute)
        End If
    End Sub

    ''' <summary>
    ''' Returns only rows with RecordTypeID 1 for the given template, sorted by form name and then
    ''' with the highest InstanceID first; the class-level strSQL is overwritten.
    ''' </summary>
    Function Get_CallTemplateForms(intTemplateID As Integer) As DataSet
        Dim dsForms As New DataSet

        strSQL = "SELECT dbo.tbl_RecordTemplatesForms.TemplateID, dbo.tbl_RecordTemplatesForms.RecordTypeID, " _
            & " dbo.tbl_RecordTemplatesForms.FormID, dbo.tbl_RecordTemplatesForms.InstanceID, dbo.tbl_VFCTForms.FormName" _
            & " FROM dbo.tbl_RecordTemplatesForms INNER JOIN dbo.tbl_VFCTForms ON dbo.tbl_RecordTemplatesForms.FormID = dbo.tbl_VFCTForms.FormID" _
            & " WHERE(dbo.tbl_RecordTemplatesForms.RecordTypeID = 1 And dbo.tbl_RecordTemplatesForms.TemplateID = " & intTemplateID.ToString & ")" _
            & " ORDER BY dbo.tbl_VFCTForms.FormName, dbo.tbl_RecordTemplatesForms.InstanceID DESC"

        Dim db As New SqlDatabase(strConnect)
        dsForms = db.ExecuteDataSet(CommandType.Text, strSQL)
        ' Naming the table "CallForms" lets callers look it up by name; when no forms match, the
        ' table is still there but has zero rows.
        dsForms.Tables(0).TableName = "CallForms"
        Return (dsForms)

    End Function

    ''' <summary>
    ''' Fetches the next instance ID through FormDetails before either insert, so both rows refer to
    ''' the same instance, and uses FCTDSN rather than strConnect for all three operations.
    ''' </summary>
    Function AddFormToCall(intRecordID As Integer, intRecordTypeID As Integer, intFormID As Integer) As Boolean
        Dim blnReturn As Boolean = False
        Try
            Dim intRowsAffected As Integer = 0
            Dim intInstanceID As Integer = 0
            Dim clsFormD As New FormDetails
            With clsFormD
                .ConnectionString = oGlobalSettings.FCTDSN
                intInstanceID = .GetNextInstanceID(intFormID)
            End With
            strSQL = "INSERT INTO tbl_RecordForms (RecordID, RecordTypeID, FormID, InstanceID) VALUES (" & intRecordID.ToString & ", " & intRecordTypeID.ToString & ", " & intFormID.ToString & ", " & intInstanceID.ToString & ")"
            Dim db As New SqlDatabase(oGlobalSettings.FCTDSN)
            intRowsAffected = db.ExecuteNonQuery(CommandType.Text, strSQL)

            ' ResponseID receives the record ID, and DateEntered and LastUpdated both start at the
            ' current local time.
            strSQL = "INSERT INTO tbl_VFCTFormStatus (FormID, ResponseID, DateEntered, LastUpdated, InstanceID) VALUES (" & intFormID.ToString & ", " & intRecordID & ", '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', '" & Format(Now, "yyyy/MM/dd HH:mm:ss") & "', " & intInstanceID.ToString & ")"
            intRowsAffected += db.ExecuteNonQuery(CommandType.Text, strSQL)
            ' The counts from the two inserts are added together, so 1 + 1 = 2 returns True, and a
            ' single affected row from either insert is also enough.
            If intRowsAffected > 0 Then
                blnReturn = True
            Else
                blnReturn = False
            End If
            db = Nothing
        Catch ex As Exception
            blnReturn = False
        End Try
        Return (blnReturn)
    End Function

End Class
