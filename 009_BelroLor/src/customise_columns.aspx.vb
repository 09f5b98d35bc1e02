' Serves an administrator-only page where the list columns for one record type are arranged: which
' columns show, in what order, and the default sort. Page_Load checks access and, on a postback
' with a numeric save mode, first stores the posted layout and optionally audits it. It then
' rebuilds the two column lists from the user's stored Customisation XML through
' GetDBCustomisedColumns, or from a default XML file through GetCustomisedColumns when nothing is
' stored. Both loaders turn each Column element into a draggable DIV, putting visible columns in
' divDropArea and the rest in divSourceArea. The record type is carried between requests in
' hdnRecordTypeID, which is seeded from the query string on first load.
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
''' <summary>
''' Page class behind the column customisation screen. Its state lives in hidden inputs that
''' round-trip through postbacks and in fields that are reset on every request.
''' </summary>
Public Class customise_columns
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As HtmlForm
    ''' <summary>
    ''' Its value is only tested for being numeric. Any numeric value on a postback makes Page_Load
    ''' save the layout held in hdnCustomisedColumns before reloading.
    ''' </summary>
    Protected WithEvents hdnSaveMode As HtmlInputHidden
    ''' <summary>
    ''' Holds the record type as text. Each method that reads it falls back to 1 when the value is
    ''' not numeric, so a missing query string ends up treated as record type 1.
    ''' </summary>
    Protected WithEvents hdnRecordTypeID As HtmlInputHidden
    ''' <summary>
    ''' Posted layout: entries separated by ";", with each entry's fields separated by "||".
    ''' SaveDBCustomisedColumns accepts only entries with exactly seven fields, and the same text is
    ''' copied into the audit message.
    ''' </summary>
    Protected WithEvents hdnCustomisedColumns As HtmlInputHidden
    ''' <summary>
    ''' Written by both loaders, which force a non-numeric value to "0". SaveDBCustomisedColumns
    ''' reads it back with CInt, so it must hold a whole number when a save is posted.
    ''' </summary>
    Protected WithEvents hdnDefaultSortID As HtmlInputHidden
    ''' <summary>
    ''' Container for hidden (visible="False") columns. The loaders look it up again with
    ''' FindControl and append one child DIV per column, in document order.
    ''' </summary>
    Protected WithEvents divSourceArea As HtmlGenericControl
    ''' <summary>
    ''' Container for shown (visible="True") columns. The order in which children are appended here
    ''' is the left-to-right column order the user sees.
    ''' </summary>
    Protected WithEvents divDropArea As HtmlGenericControl
    Protected WithEvents lstSortBy As HtmlSelect
    Protected WithEvents lstOrderBy As HtmlSelect

    ''' <summary>
    ''' Supplies the connection string, the SysLabels lookup used for titles and column headers, and
    ''' the EnableCustomViews and UserAccessAudit switches.
    ''' </summary>
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strConnect As String = String.Empty
    Dim blnUserAccessAudit As Boolean = False

    ''' <summary>
    ''' Filled by whichever loader runs, before Page_Load calls Page.DataBind. It stays empty when
    ''' the record type matches none of the loader's cases.
    ''' </summary>
    Public CustomiseTitle As String = String.Empty

    Dim oSecurityCheck As SecurityCheck = New SecurityCheck
    ''' <summary>
    ''' Stays -1 until the security check passes. It is then the user whose tbl_Users row is read
    ''' and rewritten.
    ''' </summary>
    Dim intReqUserID As Integer = -1

    ''' <summary>
    ''' The order matters: authorise, then save any posted layout, then reload the layout. Because
    ''' of this, the lists rendered after a save come from the row that was just written, not from
    ''' the posted values.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' *** Store Global Settings for database connection string
        strConnect = oGlobalSettings.ConnectionString

        ' *** Check authentication based on BelroLor Authentication Cookie ... 
        oSecurityCheck.ConnectionString = strConnect
        ' Access needs two things: a passing authentication check, and an administrator account on
        ' a site where custom views are enabled. Failing either condition redirects to
        ' denied.aspx.
        If oSecurityCheck.RunCheck = True Then
            intReqUserID = oSecurityCheck.UserID

            ' *** User must be an administrator
            If oSecurityCheck.IsAdministrator = False Or oGlobalSettings.EnableCustomViews = False Then
                ' Response.Redirect with a single argument ends the response, so no save or load
                ' code below runs for a rejected user.
                Response.Redirect("denied.aspx")
            End If
        Else
            ' Reached when the authentication cookie check fails. As above, the redirect stops the
            ' rest of Page_Load from running.
            Response.Redirect("denied.aspx")
        End If

        ' *** Check web configuration for user access audit option ...
        blnUserAccessAudit = oGlobalSettings.UserAccessAudit

        ' On first load, only the record type is captured. The layout itself is built further down
        ' for both first loads and postbacks.
        If Page.IsPostBack = False Then
            ' *** First time loading ...
            If IsNumeric(Request.QueryString("recordtypeid")) Then
                ' A non-numeric or missing query value leaves the hidden field unchanged. Each
                ' method then falls back to record type 1.
                hdnRecordTypeID.Value = Request.QueryString("recordtypeid")
            End If
        Else
            ' *** Postback initiated ... 
            If IsNumeric(hdnSaveMode.Value) Then
                ' *** Save customised column selection (save to database) ...
                SaveDBCustomisedColumns()

                ' *** Audit if required ...
                If blnUserAccessAudit = True Then
                    ' Used as the audit label when the hidden record type is none of the five
                    ' matched strings. For example, "2" would be logged as "Calls".
                    Dim strRecordType As String = "Calls"
                    ' Matches the raw hidden text rather than a parsed number, so "01" would fall
                    ' through to the default label.
                    Select Case hdnRecordTypeID.Value
                        Case "1"
                            strRecordType = oGlobalSettings.SysLabels.Item("SysLabel21")
                        Case "4"
                            strRecordType = oGlobalSettings.SysLabels.Item("SysLabel36")
                        Case "8"
                            strRecordType = oGlobalSettings.SysLabels.Item("SysLabel44")
                        Case "-101"
                            strRecordType = oGlobalSettings.SysLabels.Item("SysLabel100")
                        Case "-102"
                            strRecordType = "Contacts"
                    End Select
                    ' Logs the raw serialised layout after the label. The audit records what was
                    ' posted, including entries the save skipped for having the wrong field count.
                    oSecurityCheck.SetUserAccessAudit(intReqUserID, -1, UserAccessTypes.Search, 0, 0, "User has customised column listing for '" & strRecordType & "'.<br /><br />Customised Columns: " & hdnCustomisedColumns.Value)
                End If
            End If
        End If

        ' *** Update customised column listing from database (from prior save) ...
        If GetDBCustomisedColumns() = False Then
            ' *** No database customised column listing persists, load in default layout from filesystem ...
            GetCustomisedColumns()
        End If

        ' *** Bind page to itself ...
        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Returns True only when the user's stored Customisation XML has a non-empty element for the
    ''' current record type. Page_Load falls back to the XML default file when this returns False, including
    ''' when the user row is missing or the column is NULL or empty.
    ''' </summary>
    Public Function GetDBCustomisedColumns() As Boolean
        ' ********************************************************************************
        ' GetDBCustomisedColumns
        '
        ' Get customised column settings from database ...
        '
        ' GET
        ' ********************************************************************************
        Dim blnSuccess As Boolean = False
        ' Defaults to 1 when the hidden field is empty or non-numeric. All later branching in this
        ' method uses this integer.
        Dim intRecordTypeID As Integer = 1
        If IsNumeric(hdnRecordTypeID.Value) Then intRecordTypeID = CInt(hdnRecordTypeID.Value)
        Dim strXML As String = String.Empty

        ' Reads the single Customisation column for the current user. A missing row or a NULL
        ' value leaves strXML empty, and the method then returns False.
        Dim db As Database = New SqlDatabase(strConnect)
        ' intReqUserID is an Integer from SecurityCheck, so only digits are concatenated into the
        ' query text.
        Dim strSQL As String = "SELECT Customisation FROM tbl_Users WHERE UserID = " & intReqUserID.ToString
        Dim dr As SqlClient.SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
        ' AndAlso ensures dr.Item is evaluated only when a row was actually read.
        If dr.Read = True AndAlso IsDBNull(dr.Item("Customisation")) = False Then
            strXML = dr.Item("Customisation")
        End If
        ' The reader is closed before any XML work, so the connection is not held while the
        ' controls are being built.
        dr.Close()
        dr = Nothing

        ' Empty text means there is nothing stored for the user. The method returns False and
        ' Page_Load falls back to the default file.
        If strXML <> "" Then
            Dim xmlDoc As XmlDocument = New XmlDocument
            ' LoadXml throws on malformed stored text; nothing here catches that.
            xmlDoc.LoadXml(strXML)

            Dim xmlNodeList As XmlNodeList = Nothing

            ' Chooses both the screen title and the per-type element inside <Customisation>. The
            ' element names match those written by SaveDBCustomisedColumns, so a save for one type
            ' is read back under the same type.
            Select Case intRecordTypeID
                Case RecordTypeEnum.Task
                    CustomiseTitle = "Customising " & oGlobalSettings.SysLabels("SysLabel32") & " Columns"
                    xmlNodeList = xmlDoc.GetElementsByTagName("MyTaskColumns")
                Case RecordTypeEnum.Incident
                    CustomiseTitle = "Customising " & oGlobalSettings.SysLabels("SysLabel33") & " Columns"
                    xmlNodeList = xmlDoc.GetElementsByTagName("MyProblemColumns")
                Case RecordTypeEnum.ChangeRequest
                    CustomiseTitle = "Customising " & oGlobalSettings.SysLabels("SysLabel41") & " Columns"
                    xmlNodeList = xmlDoc.GetElementsByTagName("MyChangeRequestColumns")
                ' -101 and -102 are matched as literal numbers rather than enum members, unlike
                ' the other cases.
                Case -101 ' Organisations ...
                    CustomiseTitle = "Customising " & oGlobalSettings.SysLabels("SysLabel100") & " Columns"
                    xmlNodeList = xmlDoc.GetElementsByTagName("MyOrganisationColumns")
                Case -102 ' Contacts ...
                    ' This title uses fixed text instead of a system label.
                    CustomiseTitle = "Customising Contacts Columns"
                    xmlNodeList = xmlDoc.GetElementsByTagName("MyContactColumns")
                Case RecordTypeEnum.Call ' Calls ...
                    CustomiseTitle = "Customising " & oGlobalSettings.SysLabels("SysLabel1") & " Columns"
                    xmlNodeList = xmlDoc.GetElementsByTagName("MyCallColumns")
            End Select

            ' *** Does a custom view exist ...
            If xmlNodeList.Count > 0 AndAlso xmlNodeList.Item(0).HasChildNodes Then
                ' Success means the user has a stored view for this type. The element must have at
                ' least one child; an empty element such as <MyCallColumns /> from the default
                ' skeleton counts as no view.
                blnSuccess = True

                ' *** Get column settings for this view ...
                Dim xmlNode As XmlNode = Nothing

                ' *** Get default sort id (if present) ...
                xmlNode = xmlNodeList.Item(0).ChildNodes.Item(0).ChildNodes.Item(0)
                ' Walks element → first child → first child. For data saved by
                ' SaveDBCustomisedColumns this is MyXColumns → CustomView → Columns, where
                ' defaultsort lives. An absent attribute would make .InnerText fail on Nothing.
                hdnDefaultSortID.Value = xmlNode.Attributes("defaultsort").InnerText
                ' Keeps the hidden field numeric, so the CInt in the save path can parse it on the
                ' next postback.
                If IsNumeric(hdnDefaultSortID.Value) = False Then
                    hdnDefaultSortID.Value = "0"
                End If

                ' *** Get customised columns for this view ...
                Dim xmlColumnList As XmlNodeList = xmlNode.ChildNodes
                ' Each child of <Columns> is one column definition. Its text is the header, and
                ' its attributes give width, prefix, datafield, sortid, usesystemlabel and
                ' visible.
                Dim xmlColumn As XmlNode = Nothing

                ' Numbers the drop-area DIVs 1, 2, 3… in order. This counter is separate from
                ' intAliasColumn, so IDs restart for each area.
                Dim intCustomColumn As Integer = 0 ' *** Counter for number of columns in customised view ...
                ' Numbers the source-area DIVs. For columns stored as visible, hidden, visible,
                ' the IDs come out as divTarget1, divSource1, divTarget2.
                Dim intAliasColumn As Integer = 0 ' *** Counter for number of columns in non-customised view ...

                ' These locals shadow the WithEvents fields of the same name and are fetched by ID
                ' from the page.
                Dim divSourceArea As HtmlGenericControl = CType(FindControl("divSourceArea"), HtmlGenericControl)
                Dim divDropArea As HtmlGenericControl = CType(FindControl("divDropArea"), HtmlGenericControl)
                Dim divChildControl As HtmlGenericControl

                Dim strColumnHeader As String = String.Empty
                Dim strColumnWidth As String = String.Empty
                Dim strColumnDataPrefix As String = String.Empty
                Dim strColumnDatafield As String = String.Empty
                Dim blnUseSystemLabel As Boolean = False
                Dim intSortID As Integer = 0
                Dim blnColumnVisible As Boolean = False

                ' Iterates in document order, which is the saved left-to-right order. The drop
                ' area keeps that order because each DIV is appended in turn.
                For Each xmlColumn In xmlColumnList
                    strColumnHeader = xmlColumn.InnerText
                    strColumnWidth = xmlColumn.Attributes("width").InnerText
                    strColumnDataPrefix = xmlColumn.Attributes("prefix").InnerText
                    strColumnDatafield = xmlColumn.Attributes("datafield").InnerText
                    ' CInt and CBool throw on text they cannot convert. visible and usesystemlabel
                    ' must therefore be "True"/"False" or numeric, as SaveDBCustomisedColumns
                    ' writes them from the posted fields.
                    intSortID = CInt(xmlColumn.Attributes("sortid").InnerText)
                    blnUseSystemLabel = CBool(xmlColumn.Attributes("usesystemlabel").InnerText)
                    blnColumnVisible = CBool(xmlColumn.Attributes("visible").InnerText)

                    ' A fresh control per column. All attributes are added to it before it is
                    ' attached to one of the two areas.
                    divChildControl = New HtmlGenericControl
                    ' Default caption is the prefix followed by the stored header. For example,
                    ' prefix "# " with header "Ref" shows "# Ref".
                    divChildControl.InnerText = strColumnDataPrefix & strColumnHeader

                    ' When the column asks for a system label, the header text is replaced by a
                    ' SysLabels entry chosen by sort id and record type; the prefix is kept.
                    ' Combinations with no branch keep the default caption from the line above.
                    If blnUseSystemLabel = True Then
                        '  *** Override with system label, if one exists ...
                        Select Case intSortID
                            ' Sort id 1 has a label only for Call, Task, Incident and
                            ' ChangeRequest. Organisations and Contacts keep the stored header.
                            Case 1
                                If intRecordTypeID = RecordTypeEnum.Call Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel2"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel40"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Incident Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel34"))
                                ElseIf intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel42"))
                                End If
                            ' Sort id 2 is relabelled only for Task. For every other record type
                            ' the stored header shows.
                            Case 2
                                If intRecordTypeID = RecordTypeEnum.Task Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel32"))
                                End If
                            Case 3
                                ' Sort ids 3, 4 and 5 are relabelled only for Contact. For
                                ' example, sort id 4 on a contact list with prefix "" shows the
                                ' text of SysLabel130.
                                If intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel101"))
                                End If
                            Case 4
                                If intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel130"))
                                End If
                            Case 5
                                If intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel135"))
                                End If
                            ' Sort id 6 picks a separate label for each of four record types. For
                            ' example, Incident shows SysLabel33, the same label used in the
                            ' Incident screen title.
                            Case 6
                                If intRecordTypeID = RecordTypeEnum.Call Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel3"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Incident Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel33"))
                                ElseIf intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel41"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel133"))
                                End If
                            Case 7
                                ' From here on, several cases share one label across Call,
                                ' Incident and ChangeRequest and give Contact its own. For
                                ' example, sort id 7 yields SysLabel20 for those three types and
                                ' SysLabel131 for Contact.
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel20"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel131"))
                                End If
                            Case 8
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel9"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel132"))
                                End If
                            Case 9
                                If intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel134"))
                                End If
                            Case 10
                                If intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel136"))
                                End If
                            Case 11
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel8"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel149"))
                                End If
                            Case 12
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel12"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel137"))
                                End If
                            ' Sort ids 13 to 20 also cover Task. Task reuses labels that other
                            ' types use under lower sort ids; for example, sort id 13 on Task
                            ' shows SysLabel8, as sort id 11 does for Call.
                            Case 13
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel13"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel138"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel8"))
                                End If
                            Case 14
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel14"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel114"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel9"))
                                End If
                            ' Sort id 15 has a branch for all five enum record types, each with
                            ' its own label.
                            Case 15
                                If intRecordTypeID = RecordTypeEnum.Call Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel4"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Incident Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel35"))
                                ElseIf intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel43"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel115"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel10"))
                                End If
                            Case 16
                                If intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel116"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel12"))
                                End If
                            Case 17
                                If intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel117"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel13"))
                                End If
                            Case 18
                                If intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel118"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel14"))
                                End If
                            Case 19
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel46"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel120"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel24"))
                                End If
                            Case 20
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel47"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel119"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel25"))
                                End If
                            ' Sort id 21 has no Contact branch, and 22 and 23 have only the
                            ' Call/Incident/ChangeRequest branch. Other types keep their stored
                            ' headers for these ids.
                            Case 21
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel48"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel26"))
                                End If
                            Case 22
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel49"))
                                End If
                            Case 23
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel50"))
                                End If
                            Case 24
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel51"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel106"))
                                End If
                            Case 25
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel15"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel111"))
                                End If
                            Case 26
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel16"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel139"))
                                End If
                            Case 27
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel17"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel140"))
                                End If
                            Case 28
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel18"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel141"))
                                End If
                            Case 29
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel19"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel142"))
                                End If
                            ' Sort ids 30 to 34 repeat the labels of 25 to 29 for Call, Incident
                            ' and ChangeRequest. For example, both 25 and 30 show SysLabel15,
                            ' while Contact gets a distinct label for each id.
                            Case 30
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel15"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel143"))
                                End If
                            Case 31
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel16"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel144"))
                                End If
                            Case 32
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel17"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel145"))
                                End If
                            Case 33
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel18"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel146"))
                                End If
                            Case 34
                                If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel19"))
                                ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                                    divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel147"))
                                End If
                        End Select
                    End If

                    ' Visibility alone decides the area: visible columns go to the drop area, and
                    ' all others go to the source list.
                    If blnColumnVisible = True Then
                        ' *** Create "visible" column (customised columns) ...
                        intCustomColumn = intCustomColumn + 1

                        ' *** Set the ID ...
                        divChildControl.ID = "divTarget" & intCustomColumn.ToString

                        ' *** Set the tag type for this control ...
                        divChildControl.TagName = "DIV"

                        ' Both branches give the DIV the same drag, double-click and data-*
                        ' attributes; they differ only in ID prefix and target area. The data-*
                        ' values carry the stored fields unchanged, so the client can rebuild a
                        ' save entry without the system-label override.
                        divChildControl.Attributes.Add("draggable", "true")
                        divChildControl.Attributes.Add("class", "item")
                        divChildControl.Attributes.Add("ondragover", "itemOver(event);")
                        divChildControl.Attributes.Add("ondragstart", "itemDrag(event);")
                        divChildControl.Attributes.Add("ondragend", "itemDragEnd(event);")
                        divChildControl.Attributes.Add("ondblclick", "itemDblClick(this);")
                        ' The Integer is converted to its decimal text here. For example, sort id
                        ' 7 is rendered as data-sortid="7".
                        divChildControl.Attributes.Add("data-sortid", intSortID)
                        divChildControl.Attributes.Add("data-datafield", strColumnDatafield)
                        divChildControl.Attributes.Add("data-columnheader", strColumnHeader)
                        divChildControl.Attributes.Add("data-columnwidth", strColumnWidth)
                        divChildControl.Attributes.Add("data-prefix", strColumnDataPrefix)
                        ' Boolean.ToString yields "True" or "False", which the save path later
                        ' stores as the usesystemlabel text.
                        divChildControl.Attributes.Add("data-systemlabel", blnUseSystemLabel.ToString)

                        ' *** !!! Careful about changing the INSERT order into drop area !!! ***
                        divDropArea.Controls.Add(divChildControl)
                    Else
                        ' *** Create "non-visible" column (un-customised columns) ...
                        intAliasColumn = intAliasColumn + 1

                        ' *** Set the ID ...
                        divChildControl.ID = "divSource" & intAliasColumn.ToString

                        ' *** Set the tag type for this control ...
                        divChildControl.TagName = "DIV"

                        ' Same attributes as the drop-area branch, so a column dragged between the
                        ' two areas keeps its data.
                        divChildControl.Attributes.Add("draggable", "true")
                        divChildControl.Attributes.Add("class", "item")
                        divChildControl.Attributes.Add("ondragover", "itemOver(event);")
                        divChildControl.Attributes.Add("ondragstart", "itemDrag(event);")
                        divChildControl.Attributes.Add("ondragend", "itemDragEnd(event);")
                        divChildControl.Attributes.Add("ondblclick", "itemDblClick(this);")
                        divChildControl.Attributes.Add("data-sortid", intSortID)
                        divChildControl.Attributes.Add("data-datafield", strColumnDatafield)
                        divChildControl.Attributes.Add("data-columnheader", strColumnHeader)
                        divChildControl.Attributes.Add("data-columnwidth", strColumnWidth)
                        divChildControl.Attributes.Add("data-prefix", strColumnDataPrefix)
                        divChildControl.Attributes.Add("data-systemlabel", blnUseSystemLabel.ToString)

                        ' *** !!! Careful about changing the INSERT order into source area !!! ***
                        divSourceArea.Controls.Add(divChildControl)
                    End If

                    ' *** Attach a click event to this control (child node) ...
                    divChildControl.Attributes.Add("onclick", "cmdRecordClick(this);")

                    ' *** We are done with this control (child node) ...
                    divChildControl.Dispose()
                    ' The loop variable is cleared so that each iteration starts with a new
                    ' control.
                    divChildControl = Nothing
                Next
            End If
        End If

        ' False when there is no stored XML, or when the record type's element is missing or has
        ' no children. Page_Load then builds the lists from the default file instead.
        Return blnSuccess

    End Function

    ''' <summary>
    ''' Loads the default layout for the current record type from an XML file and builds the same
    ''' drop-area and source-area controls as the database path. It also sets CustomiseTitle, as
    ''' the database path does.
    ''' </summary>
    Public Sub GetCustomisedColumns()
        ' ********************************************************************************
        ' GetCustomisedColumns
        '
        ' Get customised column settings from file system (XML file) ...
        '
        ' GET
        ' ********************************************************************************
        Dim intRecordTypeID As Integer = 1
        ' Same fallback to 1 as the database loader, so both paths agree on the record type.
        If IsNumeric(hdnRecordTypeID.Value) Then intRecordTypeID = CInt(hdnRecordTypeID.Value)
        Dim strXMLFile As String = String.Empty

        ' Maps the record type to a title and to a default layout file. The file names are
        ' relative to the page, because they are resolved with Server.MapPath below.
        Select Case intRecordTypeID
            Case RecordTypeEnum.Task ' Tasks ...
                CustomiseTitle = "Customising " & oGlobalSettings.SysLabels("SysLabel32") & " Columns"
                strXMLFile = "custom_tasks.xml"
            Case RecordTypeEnum.Incident ' Problems ...
                CustomiseTitle = "Customising " & oGlobalSettings.SysLabels("SysLabel33") & " Columns"
                strXMLFile = "custom_problems.xml"
            Case RecordTypeEnum.ChangeRequest ' Change Requests ...
                CustomiseTitle = "Customising " & oGlobalSettings.SysLabels("SysLabel41") & " Columns"
                strXMLFile = "custom_changerequests.xml"
            Case -101 ' Organisations ...
                CustomiseTitle = "Customising " & oGlobalSettings.SysLabels("SysLabel100") & " Columns"
                strXMLFile = "custom_organisations.xml"
            Case -102 ' Contacts ...
                CustomiseTitle = "Customising Contacts Columns"
                strXMLFile = "custom_contacts.xml"
            Case RecordTypeEnum.Call ' Calls ...
                CustomiseTitle = "Customising " & oGlobalSettings.SysLabels("SysLabel1") & " Columns"
                strXMLFile = "custom_calls.xml"
        End Select

        Dim xmlDoc As XmlDocument = New XmlDocument
        ' XmlDocument.Load reads from disk on every request, and throws if the file is missing or
        ' malformed.
        xmlDoc.Load(Server.MapPath(strXMLFile))

        Dim xmlCustomView As XmlNode = Nothing
        ' Takes the first <Columns> element anywhere in the file, wherever it is nested.
        ' defaultsort is read from it and forced to "0" when not numeric, as in the database path.
        xmlCustomView = xmlDoc.GetElementsByTagName("Columns").Item(0)
        hdnDefaultSortID.Value = xmlCustomView.Attributes("defaultsort").InnerText
        If IsNumeric(hdnDefaultSortID.Value) = False Then
            hdnDefaultSortID.Value = "0"
        End If

        ' Collects every <Column> element in the document, in document order, rather than only the
        ' children of the Columns node used above. A file with one Columns block gives the same
        ' result either way.
        Dim xmlColumnList As XmlNodeList = xmlDoc.GetElementsByTagName("Column")
        Dim xmlColumn As XmlNode = Nothing

        Dim intCustomColumn As Integer = 0 ' *** Counter for number of columns in customised view ...
        Dim intAliasColumn As Integer = 0 ' *** Counter for number of columns in non-customised view ...

        Dim divSourceArea As HtmlGenericControl = CType(FindControl("divSourceArea"), HtmlGenericControl)
        Dim divDropArea As HtmlGenericControl = CType(FindControl("divDropArea"), HtmlGenericControl)
        Dim divChildControl As HtmlGenericControl

        Dim strColumnHeader As String = String.Empty
        Dim strColumnWidth As String = String.Empty
        Dim strColumnDataPrefix As String = String.Empty
        Dim strColumnDatafield As String = String.Empty
        Dim blnUseSystemLabel As Boolean = False
        Dim intSortID As Integer = 0
        Dim blnColumnVisible As Boolean = False

        ' Each Column must carry all six attributes read below. A missing one makes .InnerText
        ' fail on Nothing, and bad sortid, usesystemlabel or visible text makes CInt or CBool
        ' throw.
        For Each xmlColumn In xmlColumnList
            strColumnHeader = xmlColumn.InnerText
            strColumnWidth = xmlColumn.Attributes("width").InnerText
            strColumnDataPrefix = xmlColumn.Attributes("prefix").InnerText
            strColumnDatafield = xmlColumn.Attributes("datafield").InnerText
            intSortID = CInt(xmlColumn.Attributes("sortid").InnerText)
            blnUseSystemLabel = CBool(xmlColumn.Attributes("usesystemlabel").InnerText)
            blnColumnVisible = CBool(xmlColumn.Attributes("visible").InnerText)

            divChildControl = New HtmlGenericControl
            divChildControl.InnerText = strColumnDataPrefix & strColumnHeader

            ' Applies the same sort-id and record-type label mapping as the database loader, so a
            ' default layout and a saved layout show identical captions for the same column.
            If blnUseSystemLabel = True Then
                '  *** Override with system label, if one exists ...
                Select Case intSortID
                    ' For example, a default Calls file with sort id 1 and usesystemlabel True
                    ' shows the prefix followed by SysLabel2. Under record type -101 the same
                    ' column keeps its file header.
                    Case 1
                        If intRecordTypeID = RecordTypeEnum.Call Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel2"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel40"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Incident Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel34"))
                        ElseIf intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel42"))
                        End If
                    Case 2
                        If intRecordTypeID = RecordTypeEnum.Task Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel32"))
                        End If
                    Case 3
                        If intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel101"))
                        End If
                    Case 4
                        If intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel130"))
                        End If
                    Case 5
                        If intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel135"))
                        End If
                    ' Sort id 6 has four record-type branches; a Task column with this id keeps
                    ' its stored header.
                    Case 6
                        If intRecordTypeID = RecordTypeEnum.Call Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel3"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Incident Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel33"))
                        ElseIf intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel41"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel133"))
                        End If
                    Case 7
                        ' For example, sort id 8 shows SysLabel9 for Call, Incident and
                        ' ChangeRequest, SysLabel132 for Contact, and the stored header for Task.
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel20"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel131"))
                        End If
                    Case 8
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel9"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel132"))
                        End If
                    Case 9
                        If intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel134"))
                        End If
                    Case 10
                        If intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel136"))
                        End If
                    Case 11
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel8"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel149"))
                        End If
                    Case 12
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel12"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel137"))
                        End If
                    ' Sort ids 13 and 14 also cover Task, with labels that Call uses under sort
                    ' ids 11 and 8 respectively.
                    Case 13
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel13"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel138"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel8"))
                        End If
                    Case 14
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel14"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel114"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel9"))
                        End If
                    ' Sort id 15 is the one case with a separate label for every enum record type.
                    Case 15
                        If intRecordTypeID = RecordTypeEnum.Call Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel4"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Incident Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel35"))
                        ElseIf intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel43"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel115"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel10"))
                        End If
                    Case 16
                        If intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel116"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel12"))
                        End If
                    Case 17
                        If intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel117"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel13"))
                        End If
                    Case 18
                        If intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel118"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel14"))
                        End If
                    Case 19
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel46"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel120"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel24"))
                        End If
                    Case 20
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel47"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel119"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel25"))
                        End If
                    ' Sort ids 21 to 23 have no Contact branch, so a contact column with one of
                    ' these ids keeps its file header.
                    Case 21
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel48"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Task Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel26"))
                        End If
                    Case 22
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel49"))
                        End If
                    Case 23
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel50"))
                        End If
                    Case 24
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel51"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel106"))
                        End If
                    Case 25
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel15"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel111"))
                        End If
                    Case 26
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel16"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel139"))
                        End If
                    Case 27
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel17"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel140"))
                        End If
                    Case 28
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel18"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel141"))
                        End If
                    Case 29
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel19"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel142"))
                        End If
                    ' Sort ids 30 to 34 reuse the Call/Incident/ChangeRequest labels of 25 to 29,
                    ' while Contact gets distinct labels.
                    Case 30
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel15"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel143"))
                        End If
                    Case 31
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel16"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel144"))
                        End If
                    Case 32
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel17"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel145"))
                        End If
                    Case 33
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel18"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel146"))
                        End If
                    Case 34
                        If intRecordTypeID = RecordTypeEnum.Call Or intRecordTypeID = RecordTypeEnum.Incident Or intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel19"))
                        ElseIf intRecordTypeID = RecordTypeEnum.Contact Then
                            divChildControl.InnerText = strColumnDataPrefix & CStr(oGlobalSettings.SysLabels("SysLabel147"))
                        End If
                End Select
            End If

            ' The visible attribute from the file decides whether a column starts in the drop area
            ' or in the source list. Counters and ID prefixes work as in the database loader.
            If blnColumnVisible = True Then
                ' *** Create "visible" column (customised columns) ...
                intCustomColumn = intCustomColumn + 1

                ' *** Set the ID ...
                divChildControl.ID = "divTarget" & intCustomColumn.ToString

                ' *** Set the tag type for this control ...
                divChildControl.TagName = "DIV"

                ' Same attribute set as the database path, so client script treats default and
                ' saved layouts alike.
                divChildControl.Attributes.Add("draggable", "true")
                divChildControl.Attributes.Add("class", "item")
                divChildControl.Attributes.Add("ondragover", "itemOver(event);")
                divChildControl.Attributes.Add("ondragstart", "itemDrag(event);")
                divChildControl.Attributes.Add("ondragend", "itemDragEnd(event);")
                divChildControl.Attributes.Add("ondblclick", "itemDblClick(this);")
                divChildControl.Attributes.Add("data-sortid", intSortID)
                divChildControl.Attributes.Add("data-datafield", strColumnDatafield)
                divChildControl.Attributes.Add("data-columnheader", strColumnHeader)
                divChildControl.Attributes.Add("data-columnwidth", strColumnWidth)
                divChildControl.Attributes.Add("data-prefix", strColumnDataPrefix)
                divChildControl.Attributes.Add("data-systemlabel", blnUseSystemLabel.ToString)

                ' *** !!! Careful about changing the INSERT order into drop area !!! ***
                divDropArea.Controls.Add(divChildControl)
            Else
                ' *** Create "non-visible" column (un-customised columns) ...
                intAliasColumn = intAliasColumn + 1

                ' *** Set the ID ...
                divChildControl.ID = "divSource" & intAliasColumn.ToString

                ' *** Set the tag type for this control ...
                divChildControl.TagName = "DIV"

                ' Hidden default columns get the same data-* attributes, so they can be dragged
                ' into the drop area and saved.
                divChildControl.Attributes.Add("draggable", "true")
                divChildControl.Attributes.Add("class", "item")
                divChildControl.Attributes.Add("ondragover", "itemOver(event);")
                divChildControl.Attributes.Add("ondragstart", "itemDrag(event);")
                divChildControl.Attributes.Add("ondragend", "itemDragEnd(event);")
                divChildControl.Attributes.Add("ondblclick", "itemDblClick(this);")
                divChildControl.Attributes.Add("data-sortid", intSortID)
                divChildControl.Attributes.Add("data-datafield", strColumnDatafield)
                divChildControl.Attributes.Add("data-columnheader", strColumnHeader)
                divChildControl.Attributes.Add("data-columnwidth", strColumnWidth)
                divChildControl.Attributes.Add("data-prefix", strColumnDataPrefix)
                divChildControl.Attributes.Add("data-systemlabel", blnUseSystemLabel.ToString)

                ' *** !!! Careful about changing the INSERT order into source area !!! ***
                divSourceArea.Controls.Add(divChildControl)
            End If

            ' *** Attach a click event to this control (child node) ...
            divChildControl.Attributes.Add("onclick", "cmdRecordClick(this);")

            ' *** We are done with this control (child node) ...
            divChildControl.Dispose()
            ' Cleared so that the next column starts from a new control.
            divChildControl = Nothing
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds only the current record type's element inside the user's Customisation XML and
    ''' leaves the other elements as stored. It then writes the whole document back to tbl_Users.
    ''' Page_Load calls it before reloading, so the lists shown next come from this write.
    ''' </summary>
    Public Function SaveDBCustomisedColumns()
        ' ********************************************************************************
        ' SaveDBCustomisedColumns
        '
        ' Save customised column settings to database ...
        '
        ' SAVE STRATEGY
        '
        ' We take the data posted from view and convert it to a string to make it easy
        ' to rebuild on successive PAGE_LOADs after save to database is committed.
        '
        ' ********************************************************************************
        Dim blnSuccess As Boolean = False
        ' Expected form: entries separated by ";", each
        ' "sortid||visible||datafield||prefix||usesystemlabel||header||width". For example,
        ' "5||True||Ref||#||False||Reference||80" becomes one Column element.
        Dim strSerialisedXML As String = String.Empty
        strSerialisedXML = hdnCustomisedColumns.Value

        ' An empty post changes nothing in the database.
        If strSerialisedXML <> "" Then
            ' A trailing ";" yields an empty last entry. Splitting that entry on "||" gives one
            ' element, so the field-count check below skips it.
            Dim aSerialisedXML As Array = Split(strSerialisedXML, ";")
            Dim strRootName As String = String.Empty

            Dim intRecordTypeID As Integer = 1
            If IsNumeric(hdnRecordTypeID.Value) Then intRecordTypeID = CInt(hdnRecordTypeID.Value)
            Dim strXML As String = String.Empty

            Dim db As Database = New SqlDatabase(strConnect)
            Dim strSQL As String = "SELECT Customisation FROM tbl_Users WHERE UserID = " & intReqUserID.ToString
            Dim dr As SqlClient.SqlDataReader = db.ExecuteReader(CommandType.Text, strSQL)
            ' Loads the current row first so that the other record types' elements, and MyLinks
            ' and MyReports, survive the rewrite.
            If dr.Read = True AndAlso IsDBNull(dr.Item("Customisation")) = False Then
                strXML = dr.Item("Customisation")
            End If
            dr.Close()
            dr = Nothing

            ' A user with no stored customisation starts from this skeleton with one empty element
            ' per section. The loader treats these empty elements as having no view.
            If strXML = "" Then
                strXML = "<Customisation><MyLinks /><MyReports /><MyTaskColumns /><MyCallColumns /><MyProblemColumns /><MyChangeRequestColumns /><MyOrganisationColumns /><MyContactColumns /></Customisation>"
            End If
            Dim xmlDoc As XmlDocument = New XmlDocument
            ' Stored text that is not well-formed XML makes LoadXml throw, and no update follows.
            xmlDoc.LoadXml(strXML)

            Dim xmlNode As XmlNode
            ' Picks the same element names that GetDBCustomisedColumns searches for. For example,
            ' record type -102 writes under MyContactColumns.
            Select Case intRecordTypeID
                Case RecordTypeEnum.Task ' Tasks ...
                    strRootName = "MyTaskColumns"
                    xmlNode = xmlDoc.GetElementsByTagName(strRootName).Item(0)

                Case RecordTypeEnum.Incident ' Problems ...
                    strRootName = "MyProblemColumns"
                    xmlNode = xmlDoc.GetElementsByTagName(strRootName).Item(0)

                Case RecordTypeEnum.ChangeRequest ' Change Requests ...
                    strRootName = "MyChangeRequestColumns"
                    xmlNode = xmlDoc.GetElementsByTagName(strRootName).Item(0)

                Case -101 ' Organisations ...
                    strRootName = "MyOrganisationColumns"
                    xmlNode = xmlDoc.GetElementsByTagName(strRootName).Item(0)

                Case -102 ' Contacts ...
                    strRootName = "MyContactColumns"
                    xmlNode = xmlDoc.GetElementsByTagName(strRootName).Item(0)

                Case RecordTypeEnum.Call ' Calls ...
                    strRootName = "MyCallColumns"
                    xmlNode = xmlDoc.GetElementsByTagName(strRootName).Item(0)
            End Select

            ' A found element has its children and attributes cleared by RemoveAll; a missing one
            ' is created. In both cases it is then appended to the document's first child, which
            ' moves an existing element to the end of that parent rather than copying it.
            If IsNothing(xmlNode) = True Then
                ' *** Node not present, so we just insert a new node ...
                xmlNode = xmlDoc.CreateElement(strRootName)
            Else
                ' *** First, delete all child nodes ...
                xmlNode.RemoveAll()
            End If

            ' *** Insert into parent --> customisation root node ...
            xmlDoc.ChildNodes(0).AppendChild(xmlNode)

            ' *** Create the root node --> <CustomView> ...
            Dim xmlViewNode As XmlNode = xmlDoc.CreateElement("CustomView")

            ' *** Insert into parent --> root node (<CustomView> to <Columns>) ...
            xmlNode.AppendChild(xmlViewNode)

            ' Column elements are built under this node first; it is attached under <CustomView>
            ' after the loop. The final shape is MyXColumns > CustomView > Columns[defaultsort] >
            ' Column, the path the database loader walks.
            Dim xmlColumns As XmlNode = xmlDoc.CreateElement("Columns")
            Dim xmlColumn As XmlNode = Nothing
            Dim xmlAttribute As XmlAttribute = Nothing

            ' intCounter indexes the ";" entries. The other locals hold one entry's fields and are
            ' overwritten for each accepted entry.
            Dim intCounter As Integer = 0
            Dim intColumnID As Integer = 0
            Dim strColumnVisible As String = String.Empty
            Dim strColumnDatafield As String = String.Empty
            Dim strColumnDataPrefix As String = String.Empty
            Dim strColumnUseSystemLabel As String = String.Empty
            Dim strColumn As String = String.Empty
            Dim strColumnWidth As String = String.Empty

            Dim intDefaultSortID As Integer
            For intCounter = 0 To aSerialisedXML.Length - 1
                ' *** Store each set of column name, datafield, etc ... 
                Dim arrPerColumn As Array = Split(aSerialisedXML(intCounter), "||")
                ' Entries with any other field count are skipped without error. A header or prefix
                ' containing "||" therefore drops that column from the saved view.
                If arrPerColumn.Length = 7 Then
                    ' A non-numeric sort id is stored as 0, which matches none of the system-label
                    ' cases when the layout is loaded again.
                    If IsNumeric(arrPerColumn(0)) = True Then
                        intColumnID = CInt(arrPerColumn(0))
                    Else
                        intColumnID = 0
                    End If

                    ' These empty-string checks keep the posted text unchanged; only the width
                    ' check below substitutes a value.
                    If arrPerColumn(1) <> "" Then
                        strColumnVisible = arrPerColumn(1)
                    Else
                        strColumnVisible = ""
                    End If

                    If arrPerColumn(2) <> "" Then
                        strColumnDatafield = arrPerColumn(2)
                    Else
                        strColumnDatafield = ""
                    End If

                    If arrPerColumn(3) <> "" Then
                        strColumnDataPrefix = arrPerColumn(3)
                    Else
                        strColumnDataPrefix = ""
                    End If

                    If arrPerColumn(4) <> "" Then
                        strColumnUseSystemLabel = arrPerColumn(4)
                    Else
                        strColumnUseSystemLabel = ""
                    End If

                    If arrPerColumn(5) <> "" Then
                        strColumn = arrPerColumn(5)
                    Else
                        strColumn = ""
                    End If

                    ' An empty width is stored as "100". For example,
                    ' "7||False||Status||||False||Status||" saves width="100".
                    If arrPerColumn(6) <> "" Then
                        strColumnWidth = arrPerColumn(6)
                    Else
                        strColumnWidth = "100"
                    End If

                    ' *** Columns (child nodes of <Columns>) ...
                    xmlColumn = xmlDoc.CreateElement("Column")
                    ' The header becomes the element's text, which the loaders read back with
                    ' InnerText. CreateElement and InnerText escape markup characters on output.
                    xmlColumn.InnerText = strColumn

                    ' *** Attributes ...
                    xmlAttribute = xmlDoc.CreateAttribute("sortid")
                    ' Attributes are written with the same names the loaders read: sortid,
                    ' visible, datafield, prefix, usesystemlabel and width.
                    xmlAttribute.Value = intColumnID.ToString
                    xmlColumn.Attributes.Append(xmlAttribute)

                    xmlAttribute = xmlDoc.CreateAttribute("visible")
                    ' Stored as posted. The loaders apply CBool to this text, so it must be
                    ' "True", "False" or numeric for the next load to succeed.
                    xmlAttribute.Value = strColumnVisible
                    xmlColumn.Attributes.Append(xmlAttribute)

                    xmlAttribute = xmlDoc.CreateAttribute("datafield")
                    xmlAttribute.Value = strColumnDatafield
                    xmlColumn.Attributes.Append(xmlAttribute)

                    xmlAttribute = xmlDoc.CreateAttribute("prefix")
                    xmlAttribute.Value = strColumnDataPrefix
                    xmlColumn.Attributes.Append(xmlAttribute)

                    xmlAttribute = xmlDoc.CreateAttribute("usesystemlabel")
                    xmlAttribute.Value = strColumnUseSystemLabel
                    xmlColumn.Attributes.Append(xmlAttribute)

                    xmlAttribute = xmlDoc.CreateAttribute("width")
                    xmlAttribute.Value = strColumnWidth
                    xmlColumn.Attributes.Append(xmlAttribute)

                    ' *** Insert into parent --> <Columns> ...
                    xmlColumns.AppendChild(xmlColumn)
                End If
                ' *** Control (array) memory ...
                arrPerColumn = Nothing
            Next

            ' CInt throws if the hidden field is empty or non-numeric. Both loaders leave it as a
            ' number, falling back to "0".
            intDefaultSortID = CInt(hdnDefaultSortID.Value)
            xmlAttribute = xmlDoc.CreateAttribute("defaultsort")
            ' The Integer is converted to text on assignment. For example, a default sort of 3 is
            ' stored as defaultsort="3".
            xmlAttribute.Value = intDefaultSortID
            xmlColumns.Attributes.Append(xmlAttribute)

            ' *** Insert into parent --> <CustomView> ...
            xmlViewNode.AppendChild(xmlColumns)

            ' OuterXml serialises the whole document, including the untouched sections for other
            ' record types.
            strXML = xmlDoc.OuterXml
            ' intReqUserID was copied from this same property in Page_Load, so the UPDATE targets
            ' the row the SELECT read.
            strSQL = "UPDATE tbl_Users SET Customisation = @Customisation WHERE UserID = " & oSecurityCheck.UserID.ToString
            Using cmd As DbCommand = db.GetSqlStringCommand(strSQL)
                ' The XML text is passed as a parameter rather than concatenated, so quotes and
                ' angle brackets inside headers need no SQL escaping.
                db.AddInParameter(cmd, "@Customisation", DbType.String, strXML)
                db.ExecuteNonQuery(cmd)
            End Using
            ' The reference is dropped here; the command was already disposed by the Using block.
            db = Nothing

        End If

        ' Page_Load ignores this return value.
        Return blnSuccess

    End Function

    ''' <summary>
    ''' Writes a layout file from hdnCustomisedColumns. Entries are split on ";" and each entry's
    ''' fields on ",", taking exactly six fields: sortid, visible, datafield, prefix, usesystemlabel
    ''' and header. Only record types 1, 4 and 8 have a target file name here.
    ''' </summary>
    Public Sub SaveCustomisedColumns()
        ' ********************************************************************************
        ' SaveCustomisedColumns
        '
        ' Save customised column settings to XML file system ...
        '
        ' SAVE STRATEGY
        '
        ' We take the data posted from view and convert it to a string to make it easy
        ' to rebuild on successive PAGE_LOADs after save to XML file is committed.
        '
        ' ********************************************************************************
        Dim strSerialisedXML As String = String.Empty
        ' An empty hidden field means no file is opened or changed.
        strSerialisedXML = hdnCustomisedColumns.Value

        If strSerialisedXML <> "" Then
            Dim intRecordTypeID As Integer = 1
            ' The same fallback to 1 as the other methods, so a missing record type targets
            ' custom_calls.xml.
            If IsNumeric(hdnRecordTypeID.Value) Then intRecordTypeID = CInt(hdnRecordTypeID.Value)
            Dim strXMLFile As String = String.Empty

            ' Literal numbers are matched rather than enum members. Values other than 1, 4 and 8
            ' leave strXMLFile empty.
            Select Case intRecordTypeID
                Case 1
                    strXMLFile = "custom_calls.xml"
                Case 4
                    strXMLFile = "custom_problems.xml"
                Case 8
                    strXMLFile = "custom_changerequests.xml"
            End Select

            Dim intCounter As Integer = 0
            Dim intSortID As Integer = 0
            Dim strVisible As String = String.Empty
            Dim strDatafield As String = String.Empty
            Dim strPrefix As String = String.Empty
            Dim strUseSystemLabel As String = String.Empty
            Dim strColumnHeader As String = String.Empty

            Dim aSerialisedXML As Array = Split(strSerialisedXML, ";")
            ' Converted before the writer opens, so a non-numeric default sort throws without
            ' touching the file.
            Dim intDefaultSortID As Integer = CInt(hdnDefaultSortID.Value)

            ' Creates or truncates the file at the mapped path, so the previous contents are
            ' replaced as soon as the writer opens.
            Dim writer As New XmlTextWriter(Server.MapPath(strXMLFile), System.Text.Encoding.UTF8)
            writer.WriteStartDocument()
            ' The root here is <CustomView> with <Columns> directly inside it.
            ' GetCustomisedColumns finds both by tag name, so the depth of nesting does not affect
            ' reading.
            writer.WriteStartElement("CustomView")

            ' The newline and tab strings only indent the file for readability; the loaders find
            ' elements by name and ignore this whitespace.
            writer.WriteString(vbCrLf & vbTab & vbTab)
            writer.WriteStartElement("Columns")
            ' The default sort is written once, on Columns, the element the file loader reads it
            ' from.
            writer.WriteAttributeString("defaultsort", intDefaultSortID.ToString)

            writer.WriteString(vbCrLf & vbTab & vbTab & vbTab)
            For intCounter = 0 To aSerialisedXML.Length - 1
                ' *** Store each set of column name, datafield, etc ... 
                Dim arrPerColumn As Array = Split(aSerialisedXML(intCounter), ",")
                ' Entries with any other field count are skipped. For example,
                ' "3,True,Logged,,False,Date" is accepted, while a header containing a comma
                ' splits into seven fields and is dropped.
                If arrPerColumn.Length = 6 Then
                    ' A non-numeric sort id is written as 0; the text fields are copied as posted.
                    If IsNumeric(arrPerColumn(0)) = True Then
                        intSortID = CInt(arrPerColumn(0))
                    Else
                        intSortID = 0
                    End If

                    If arrPerColumn(1) <> "" Then
                        strVisible = arrPerColumn(1)
                    Else
                        strVisible = ""
                    End If

                    If arrPerColumn(2) <> "" Then
                        strDatafield = arrPerColumn(2)
                    Else
                        strDatafield = ""
                    End If

                    If arrPerColumn(3) <> "" Then
                        strPrefix = arrPerColumn(3)
                    Else
                        strPrefix = ""
                    End If

                    If arrPerColumn(4) <> "" Then
                        strUseSystemLabel = arrPerColumn(4)
                    Else
                        strUseSystemLabel = ""
                    End If

                    If arrPerColumn(5) <> "" Then
                        strColumnHeader = arrPerColumn(5)
                    Else
                        strColumnHeader = ""
                    End If

                    ' Attributes are written before the text content, as XmlTextWriter requires.
                    ' The header text is escaped by WriteString.
                    writer.WriteStartElement("Column")
                    writer.WriteAttributeString("sortid", intSortID.ToString)
                    writer.WriteAttributeString("visible", strVisible)
                    writer.WriteAttributeString("datafield", strDatafield)
                    writer.WriteAttributeString("prefix", strPrefix)
                    writer.WriteAttributeString("usesystemlabel", strUseSystemLabel)
                    writer.WriteString(strColumnHeader)
                    writer.WriteEndElement()
                    ' Indents the next Column. After the last entry this leaves a trailing indent
                    ' before the closing tags.
                    writer.WriteString(vbCrLf & vbTab & vbTab & vbTab)
                End If
                arrPerColumn = Nothing
            Next

            writer.WriteString(vbCrLf)
            writer.WriteEndElement() ' *** Columns ...

            writer.WriteString(vbCrLf)
            writer.WriteEndElement() ' *** CustomView ...

            ' WriteEndDocument closes any elements still open. The two explicit WriteEndElement
            ' calls above have already closed Columns and CustomView.
            writer.WriteEndDocument()
            ' Close flushes the buffered output and releases the file, so the next load can read
            ' it.
            writer.Close()
            aSerialisedXML = Nothing
        End If

    End Sub

End Class
