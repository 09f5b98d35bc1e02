' Shows one correspondence record to a CRM user, either read-only (mode "2") or as an editable
' view whose category, flag and read status can be changed and saved on postback. Page_Load first
' runs a security check. On the first load it may mark the item read and then loads it. On
' postback it reloads the item, re-checks group membership and saves the hidden-field values
' unless the user is limited to read-only. GetCorrespondenceDetails fills the public fields and
' controls and calls GetCorrespondenceAttachments to render links into one of two divs. The
' category context menu and the navigation menu are rebuilt on every request before the page
' binds.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports AlreRen.belroLor.Library


Partial Public Class ViewCorrespondence

    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Field initializers run in declaration order, so this must stay above strConnect, which reads
    ''' CRMDSN from it.
    ''' </summary>
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

    Private strConnect As String = oGlobalSettings.CRMDSN
    ''' <summary>
    ''' Both security objects are set to Nothing near the end of Page_Load, so every method that
    ''' uses them must run before that point.
    ''' </summary>
    Private objSecurityCheck As New SecurityCheck
    Private objSecurityProfile As New AlreRen.belroLor.Library.CRMSecurityProfile

    ''' <summary>
    ''' These public values are filled only when GetCorrespondenceDetails loads a record; otherwise
    ''' they stay empty strings.
    ''' </summary>
    Public strCategoryName As String = ""
    Public strSubject As String = ""
    Public strMailFrom As String = ""
    Public strMailSent As String = ""
    Public strMailTo As String = ""
    Public strMailCc As String = ""
    Public strMailBcc As String = ""
    ''' <summary>
    ''' This default of 100 is replaced on every request by SetCategoryContextMenu.
    ''' </summary>
    Public intCategoryMenuHeight As Integer = 100
    Public strPageTitle As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        objSecurityCheck.ConnectionString = strConnect

        ' Response.Redirect with one argument ends the response, so a failed check stops the page
        ' here.
        If objSecurityCheck.RunCheck = False Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        Else
            objSecurityProfile.ConnectionString = strConnect
            objSecurityProfile.UserID = CType(Session("HD_USER"), UserDetails).UserID
        End If

        ' On the first request the mode and id come from the query string and persist in hidden
        ' fields, so postbacks rely on the hidden fields instead.
        If Page.IsPostBack = False Then

            hdnMode.Value = Request.QueryString("mode")

            If hdnMode.Value = "2" Then
                divReadonly.Visible = True
                divMain.Visible = False
            Else
                divReadonly.Visible = False
                divMain.Visible = True
            End If


            If Request.QueryString("CorrespondenceID") <> "" Then
                hdnCorrespondenceID.Value = Request.QueryString("CorrespondenceID")

                ' Mode "1" clears the unread flag on this first load only, before the details are
                ' read, so the status icon below already shows the item as read.
                If hdnMode.Value = "1" Then
                    Dim objUnread As New AlreRen.belroLor.Library.CorrespondenceDetails
                    objUnread.ConnectionString = strConnect
                    objUnread.CorrespondenceID = New System.Guid(hdnCorrespondenceID.Value)
                    objUnread.GetCorrespondenceDetails()
                    If objUnread.IsUnread = True Then
                        objUnread.IsUnread = False
                        objUnread.SetCorrespondenceReadStatus()
                    End If
                    objUnread = Nothing
                End If

                GetCorrespondenceDetails()
            End If
        Else
            ' The record is reloaded before the security check because GetCorrespondenceDetails is
            ' what fills hdnGroupOwnerIDList. The two hidden fields are cleared first so values
            ' from the previous round trip cannot carry over.
            If hdnCorrespondenceID.Value <> "" Then
                hdnGroupOwnerIDList.Value = ""
                hdnReadonly.Value = ""
                GetCorrespondenceDetails()
                CheckSecurityProfile()
                ' A user outside the record's groups gets hdnReadonly "1" and their changes are
                ' not saved. Otherwise the save is followed by a reload so the page shows the
                ' stored values.
                If hdnReadonly.Value <> "1" Then
                    SaveCorrespondenceDetails()
                    GetCorrespondenceDetails()
                End If
            End If
        End If

        ' This also runs after the postback check above, so on postback the profile is evaluated
        ' twice.
        CheckSecurityProfile()
        objSecurityCheck = Nothing

        objSecurityProfile = Nothing

        SetCategoryContextMenu()

        BuildMenu()

        ' DataBind comes last so any binding expressions on the page see the fields and controls
        ' filled above.
        Page.DataBind()
    End Sub

    Sub BuildMenu()
        Dim menu1 As UserControl = CType(LoadControl("~/Controls/versaMenu/VersaMenuControl.ascx"), UserControl)
        Dim xmlFile As Xml.XmlDocument

        menu1.ID = "VCRMM1"

        ' The menu file is found next to the page's physical file; for C:\site\crm\view.aspx the
        ' path becomes C:\site\crm\menus\general_Menu.xml.
        Dim path As String = Request.PhysicalPath

        xmlFile = New Xml.XmlDocument
        xmlFile.Load(Left$(path, InStrRev(path, "\")) + "menus\" + "general_Menu.xml")
        Dim nl As Xml.XmlNodeList = xmlFile.GetElementsByTagName("MenuItem")

        ' The loaded control is cast to the concrete menu type so that it can receive the whole
        ' XML as a string.
        CType(menu1, AlreRen.versaMenuDN2.versaMenuControl).xmlDoc = xmlFile.OuterXml
        menu1.Visible = True
        plc1.Controls.Add(menu1)

    End Sub

    Sub CheckSecurityProfile()

        ' Administrators skip every check below and are never made read-only here.
        If objSecurityCheck.IsAdministrator = False Then

            If hdnCorrespondenceID.Value <> "" Then

                ' hdnGroupOwnerIDList is only filled outside mode "2", so in read-only mode the
                ' membership test sees whatever the field holds.
                Dim blnIsMember As Boolean = objSecurityProfile.UserInSecurityGroup(hdnGroupOwnerIDList.Value)

                If blnIsMember = False Then
                    ' A non-member can still see the record but is limited to read-only; only a
                    ' member who lacks view rights is sent to the denied page.
                    hdnReadonly.Value = "1"
                Else
                    If objSecurityProfile.CanViewCorrespondence = False Then
                        Response.Redirect("crm_denied.aspx")
                    End If
                End If
            Else

                ' With no record id, the user must belong to at least one security group, or
                ' access is denied.
                Dim strList As String = objSecurityProfile.UserHasSecurityGroup

                If strList = "" Then
                    Response.Redirect("crm_denied.aspx")
                End If

            End If

        End If
    End Sub

    Sub GetCorrespondenceDetails()

        Dim opDateFormat As New DateFormatTools(strConnect)
        Dim objCorrespondence As New AlreRen.belroLor.Library.CorrespondenceDetails
        objCorrespondence.ConnectionString = strConnect
        objCorrespondence.CorrespondenceID = New System.Guid(hdnCorrespondenceID.Value)

        ' When the record cannot be loaded, nothing is filled and the fields keep their previous
        ' values.
        If objCorrespondence.GetCorrespondenceDetails() = True Then
            hdnContactID.Value = objCorrespondence.ContactID.ToString
            hdnOrganizationID.Value = objCorrespondence.OrganizationID.ToString
            strSubject = objCorrespondence.Subject
            strMailSent = opDateFormat.DisplayExtendedFormat(objCorrespondence.PerformedOn, True)
            strMailFrom = objCorrespondence.MailFrom
            strMailTo = objCorrespondence.MailTo
            strMailCc = objCorrespondence.MailCc
            strMailBcc = objCorrespondence.MailBcc

            ' Mode "2" fills the read-only controls (divCategory1, imgRFlag, attachment list 1);
            ' any other mode fills the editable set.
            If hdnMode.Value = "2" Then
                divCategory1.Attributes("class") = objCorrespondence.CorrespondenceCategoryCssStyle
                hdnHTMLDocument.Value = objCorrespondence.Message

                ' Flags 1 to 6 each choose an image. Any other nonzero value leaves the image
                ' visible with its existing Src.
                If objCorrespondence.Flag <> 0 Then
                    imgRFlag.Visible = True
                    Select Case objCorrespondence.Flag

                        Case 1
                            imgRFlag.Src = "../../images/redflag.png"

                        Case 2
                            imgRFlag.Src = "../../images/blueflag.png"

                        Case 3
                            imgRFlag.Src = "../../images/yellowflag.png"

                        Case 4
                            imgRFlag.Src = "../../images/greenflag.png"

                        Case 5
                            imgRFlag.Src = "../../images/orangeflag.png"

                        Case 6
                            imgRFlag.Src = "../../images/purpleflag.png"

                        Case Else

                    End Select
                Else
                    imgRFlag.Visible = False
                End If

                If objCorrespondence.UpdateGUID <> "" Then
                    GetCorrespondenceAttachments(1)
                End If

            Else
                divCategory2.Attributes("class") = objCorrespondence.CorrespondenceCategoryCssStyle
                hdnHTMLDocument.Value = objCorrespondence.Message

                If Not objCorrespondence.ContactID.Equals(System.Guid.Empty) Then
                    ' The record's group owners come from its contact (type 2) when there is one,
                    ' otherwise from its organization (type 1); with neither, the field keeps its
                    ' prior value.
                    hdnGroupOwnerIDList.Value = objSecurityProfile.GetCRMRecordSecurityProfiles(2, objCorrespondence.ContactID)
                Else

                    If Not objCorrespondence.OrganizationID.Equals(System.Guid.Empty) Then
                        hdnGroupOwnerIDList.Value = objSecurityProfile.GetCRMRecordSecurityProfiles(1, objCorrespondence.OrganizationID)
                    End If

                End If

                If objCorrespondence.Flag <> 0 Then
                    ' trCategory may be shown here, but the category check below runs afterwards
                    ' and sets its final visibility.
                    trCategory.Visible = True
                    imgFlag.Visible = True
                    Select Case objCorrespondence.Flag

                        Case 1
                            imgFlag.Src = "../../images/redflag.png"

                        Case 2
                            imgFlag.Src = "../../images/blueflag.png"

                        Case 3
                            imgFlag.Src = "../../images/yellowflag.png"

                        Case 4
                            imgFlag.Src = "../../images/greenflag.png"

                        Case 5
                            imgFlag.Src = "../../images/orangeflag.png"

                        Case 6
                            imgFlag.Src = "../../images/purpleflag.png"

                        Case Else

                    End Select
                Else
                    imgFlag.Visible = False
                End If

                ' The icon and label offer the opposite of the current state; an unread item
                ' offers "Mark As Read".
                If objCorrespondence.IsUnread Then
                    imgMarkEmailStatus.Src = "../../images/email1.png"
                    imgMarkEmailStatus.Attributes("style") = "padding-right:0;"
                    divMarkEmailStatus.InnerText = "Mark As Read"
                Else
                    imgMarkEmailStatus.Src = "../../images/markunread.png"
                    imgMarkEmailStatus.Attributes("style") = "padding-right:4px;"
                    divMarkEmailStatus.InnerText = "Mark Unread"
                End If

                ' Attachments are only queried when the record carries an UpdateGUID.
                If objCorrespondence.UpdateGUID <> "" Then
                    GetCorrespondenceAttachments(2)
                End If

            End If

            If objCorrespondence.CorrespondenceCategoryID <> 0 Then
                trCategory.Visible = True
                strCategoryName = objCorrespondence.CorrespondenceCategory
            Else
                trCategory.Visible = False
            End If

            ' For example, subject "Invoice" gives the title "Invoice - Correspondence".
            strPageTitle = strSubject + " - Correspondence"

        End If

        objCorrespondence = Nothing
        opDateFormat = Nothing

    End Sub

    ''' <summary>
    ''' The index selects the target list: 1 writes to divAttachments1 (read-only view), and 2
    ''' writes to divAttachments2 (editable view).
    ''' </summary>
    Sub GetCorrespondenceAttachments(ByVal index As Integer)

        Dim strSQL As String = ""
        Dim daAttachments As SqlDataReader

        If index = 1 Then
            divAttachments1.InnerHtml = ""
        ElseIf index = 2 Then
            divAttachments2.InnerHtml = ""
        End If

        ' The join finds the icon by the text after the last dot. For "report.pdf" LEN is 10 and
        ' the reversed name has its dot at 4, so SUBSTRING starts at 10-4+2=8 and yields "pdf". A
        ' name without a dot yields an empty extension. Only rows with SeqNum above zero are
        ' listed.
        strSQL += "SELECT FileName, SeqNum, UpdateGuid, IconFile FROM tbl_VCRMCorrespondenceAttachments " & _
            "LEFT OUTER JOIN tbl_FileTypes ON tbl_FileTypes.FileExtension = SUBSTRING(tbl_VCRMCorrespondenceAttachments.filename, LEN(tbl_VCRMCorrespondenceAttachments.Filename) - CHARINDEX('.', REVERSE(tbl_VCRMCorrespondenceAttachments.Filename))+2, CHARINDEX('.', REVERSE(tbl_VCRMCorrespondenceAttachments.Filename))) " & _
            "WHERE tbl_VCRMCorrespondenceAttachments.CorrespondenceID = @CorrespondenceID AND tbl_VCRMCorrespondenceAttachments.SeqNum > 0"

        Dim db As Database = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        Dim cmdAttachments As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(cmdAttachments, "@CorrespondenceID", DbType.String, hdnCorrespondenceID.Value)

        daAttachments = CType(db.ExecuteReader(cmdAttachments), SqlDataReader)

        While daAttachments.Read = True
            ' Rows lacking an UpdateGUID or file name are skipped. Values are URL-encoded and then
            ' HTML-encoded because they go into an href attribute.
            If Not IsDBNull(daAttachments.Item("UpdateGUID")) And Not IsDBNull(daAttachments.Item("Filename")) Then
                Dim strFileName As String = Server.HtmlEncode(CStr(daAttachments.Item("Filename")))
                Dim strUpdateGuid As String = Server.HtmlEncode(Server.UrlEncode(CStr(daAttachments.Item("UpdateGUID"))))
                Dim strCorrespondenceID As String = Server.HtmlEncode(Server.UrlEncode(hdnCorrespondenceID.Value))
                If index = 1 Then
                    ' With an icon file, the entry gets an image div before the link; without one,
                    ' only the text link is written.
                    If Not IsDBNull(daAttachments.Item("IconFile")) Then
                        divAttachments1.InnerHtml += "<div class=""imgAttach""><img src=""../../images/" & Server.HtmlEncode(CStr(daAttachments.Item("IconFile"))) & """ align=""left"" border=""0"" hspace=""0"" vspace=""0"" /></div><div class=""textAttach""><a href=""getcrmattachment.aspx?CorrespondenceID=" + strCorrespondenceID + "&updateguid=" & strUpdateGuid & "&SeqNum=" & daAttachments.Item("SeqNum") & """ target=""_blank"">" & strFileName & "</a>;</div> "
                    Else
                        If Guid.TryParse(hdnCorrespondenceID.Value, Guid.Empty) = False Then
                            divAttachments1.InnerHtml += "<div class=""textAttach""><a href=""getcrmattachment.aspx?CorrespondenceID=" + strCorrespondenceID + "&updateguid=" & strUpdateGuid & "&SeqNum=" & daAttachments.Item("SeqNum") & """ target=""_blank"">" & strFileName & "</a>;</div> "
                        Else
                            divAttachments1.InnerHtml += "<div class=""textAttach""><a href=""getcrmattachment.aspx?updateguid=" & strUpdateGuid & "&SeqNum=" & daAttachments.Item("SeqNum") & """ target=""_blank"">" & strFileName & "</a>;</div> "
                        End If
                    End If
                Else
                    If Not IsDBNull(daAttachments.Item("IconFile")) Then
                        divAttachments2.InnerHtml += "<div class=""imgAttach""><img src=""../../images/" & Server.HtmlEncode(CStr(daAttachments.Item("IconFile"))) & """ align=""left"" border=""0"" hspace=""0"" vspace=""0"" /></div><div class=""textAttach""><a href=""getcrmattachment.aspx?CorrespondenceID=" + strCorrespondenceID + "&updateguid=" & strUpdateGuid & "&SeqNum=" & daAttachments.Item("SeqNum") & """ target=""_blank"">" & strFileName & "</a>;</div> "
                    Else
                        If Guid.TryParse(hdnCorrespondenceID.Value, Guid.Empty) = False Then
                            divAttachments2.InnerHtml += "<div class=""textAttach""><a href=""getcrmattachment.aspx?CorrespondenceID=" + strCorrespondenceID + "&updateguid=" & strUpdateGuid & "&SeqNum=" & daAttachments.Item("SeqNum") & """ target=""_blank"">" & strFileName & "</a>;</div> "
                        Else
                            divAttachments2.InnerHtml += "<div class=""textAttach""><a href=""getcrmattachment.aspx?updateguid=" & strUpdateGuid & "&SeqNum=" & daAttachments.Item("SeqNum") & """ target=""_blank"">" & strFileName & "</a>;</div> "
                        End If
                    End If
                End If
            End If
        End While

        If divAttachments1.InnerHtml <> "" Then
            trAttachment1.Visible = True
            ' Each entry ends with ";</div> " (8 characters), so cutting 8 removes the last
            ' separator and its closing tag, and the appended "</div>" restores the tag without
            ' the trailing semicolon.
            divAttachments1.InnerHtml = Left(divAttachments1.InnerHtml, divAttachments1.InnerHtml.Length - 8)
            divAttachments1.InnerHtml += "</div>"
        End If

        If divAttachments2.InnerHtml <> "" Then
            ' The editable view also shows a divider row above its attachments.
            trAttachHR.Visible = True
            trAttachment2.Visible = True
            divAttachments2.InnerHtml = Left(divAttachments2.InnerHtml, divAttachments2.InnerHtml.Length - 8)
            divAttachments2.InnerHtml += "</div>"
        End If

        daAttachments.Close()
        daAttachments = Nothing

    End Sub

    ''' <summary>
    ''' The record is loaded first so the fields not changed here keep their stored values when it
    ''' is written back.
    ''' </summary>
    Sub SaveCorrespondenceDetails()

        Dim objCorrespondence As New AlreRen.belroLor.Library.CorrespondenceDetails
        objCorrespondence.ConnectionString = strConnect
        objCorrespondence.CorrespondenceID = New System.Guid(hdnCorrespondenceID.Value)

        objCorrespondence.GetCorrespondenceDetails()

        ' Each hidden field is applied only when numeric, so an empty field leaves that value
        ' unchanged.
        If IsNumeric(hdnCategoryID.Value) = True Then
            objCorrespondence.CorrespondenceCategoryID = CInt(hdnCategoryID.Value)
        End If

        If IsNumeric(hdnFlagID.Value) = True Then
            objCorrespondence.Flag = CInt(hdnFlagID.Value)
        End If

        If IsNumeric(hdnIsUnRead.Value) = True Then

            ' Only 1 and 0 change the read status; any other number is ignored.
            If CInt(hdnIsUnRead.Value) = 1 Then
                objCorrespondence.IsUnread = True
            Else
                If CInt(hdnIsUnRead.Value) = 0 Then
                    objCorrespondence.IsUnread = False
                End If
            End If

        End If

        objCorrespondence.SetCorrepondenceDetails()

        objCorrespondence = Nothing

    End Sub

    Sub SetCategoryContextMenu()

        Dim daCategory As SqlDataReader
        Dim strSQL As String = ""

        Dim lngCategoryID As Integer = 0
        Dim strCategory As String = ""
        Dim strCssStyleClass As String = ""

        Dim counter As Integer = 0

        divCategoryData.InnerHtml = ""

        strSQL += "SELECT CategoryID, CategoryName, CssStyleClass FROM tbl_VCRMCorrespondenceCategory " & _
            "ORDER BY CategoryName"

        Dim db As Database = New Microsoft.Practices.EnterpriseLibrary.Data.Sql.SqlDatabase(strConnect)
        daCategory = CType(db.ExecuteReader(CommandType.Text, strSQL), SqlDataReader)

        While daCategory.Read

            lngCategoryID = daCategory("CategoryID")
            strCategory = daCategory("CategoryName")
            strCssStyleClass = daCategory("CssStyleClass")

            ' Each category becomes a clickable div whose id and cmdCategoryItem call carry the
            ' CategoryID, so the client script can tell which item was picked.
            divCategoryData.InnerHtml += "<div id=""CM_item_" + lngCategoryID.ToString + """ class=""ContextMenuItem"" onmouseover=""mouseOver('CM_item_" + lngCategoryID.ToString + "');"" onmouseout=""mouseOut('CM_item_" + lngCategoryID.ToString + "');"" onclick=""cmdCategoryItem('CM_item_" + lngCategoryID.ToString + "', " + lngCategoryID.ToString + ");"">" & "<div class=""ContextMenuItemImage""><span class=""" + strCssStyleClass + """></span></div>" + "<div class=""ContextMenuItemText"">" + strCategory + "</div></div>" + vbCrLf

            counter += 1

        End While

        daCategory.Close()
        daCategory = Nothing

        divCategoryData.InnerHtml += "<div class=""ContextMenuItemDivider""></div>" + vbCrLf

        ' The fixed "Clear Category" item passes id 0, the same value GetCorrespondenceDetails
        ' treats as having no category.
        divCategoryData.InnerHtml += "<div id=""CM_item_0"" class=""ContextMenuItem"" onmouseover=""mouseOver('CM_item_0');"" onmouseout=""mouseOut('CM_item_0');"" onclick=""cmdCategoryItem('CM_item_0', 0);""><div class=""ContextMenuItemImage""></div>" + "<div class=""ContextMenuItemText"">Clear Category</div></div>"

        ' Each category row is given 27 pixels plus 28 for the divider and clear item; five
        ' categories give 5*27+28=163.
        intCategoryMenuHeight = counter * 27 + 28

    End Sub

    Public Function ParseFriendlyHtml(ByVal HtmlBody As String) As String

        Dim strTmp As String = ""
        ' The split treats CR and LF each as separators and drops empty pieces, so line breaks
        ' vanish and the kept lines are joined with nothing between them.
        Dim strList() As String = HtmlBody.Split(Environment.NewLine.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        Dim counter As Integer = 0

        For counter = 0 To UBound(strList)
            ' The checks compare without case, and a line containing any of these document-level
            ' tags is dropped whole, along with any other content on it.
            If InStr(strList(counter), "!DOCTYPE", CompareMethod.Text) = 0 And _
                InStr(strList(counter), "<HTML>", CompareMethod.Text) = 0 And _
                InStr(strList(counter), "</HTML>", CompareMethod.Text) = 0 And _
                InStr(strList(counter), "<HEAD>", CompareMethod.Text) = 0 And _
                InStr(strList(counter), "</HEAD>", CompareMethod.Text) = 0 Then
                ' The body tags become div tags so the message can sit inside the page. For
                ' example, "<html>", "<body class=x>", "Hi", "</body>" become "<div
                ' class=x>Hi</div>".
                If InStr(strList(counter), "<body", CompareMethod.Text) <> 0 Then
                    strTmp += Replace(strList(counter), "<body", "<div")
                ElseIf InStr(strList(counter), "</body>", CompareMethod.Text) <> 0 Then
                    strTmp += Replace(strList(counter), "</body>", "</div>")
                Else
                    strTmp += strList(counter)
                End If
            End If
        Next

        Return strTmp

    End Function

End Class
