' Builds a personal panel of links and reports for the signed-in user. Page_Load passes a security
' check, then sets hidden fields about a contact photo. It reads the user's stored customisation
' XML once into strMyCustomisations and parses it twice: Link elements fill gvMyLinks and Report
' elements fill gvMyReports. LoadLinks must run before LoadReports, because only LoadLinks reads
' the XML from the database. Each grid's RowDataBound handler turns a row into a hyperlink. Where
' it points depends on the row's target value: some targets go through page script functions, and
' the rest navigate straight to the URL.
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Xml
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class user_custom_page
    Inherits System.Web.UI.Page

    Dim strConnect As String = System.Configuration.ConfigurationManager.ConnectionStrings("SqlServerConnectionString").ConnectionString()
    ''' <summary>
    ''' LoadLinks fills this and LoadReports reads it. It stays empty when the user has no row or a
    ''' NULL customisation, and then neither grid is bound.
    ''' </summary>
    Dim strMyCustomisations As String = String.Empty
    Public oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings()
    Public oUserDetails As New AlreRen.belroLor.Library.UserDetails()

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim oSecurityCheck As New SecurityCheck
        oSecurityCheck.ConnectionString = strConnect

        ' Response.Redirect with one argument ends the response, so a denied user never reaches
        ' the loaders or DataBind below.
        If oSecurityCheck.RunCheck = True Then

            Dim iWidth As Integer = 0

            ' A missing or non-numeric width leaves iWidth at 0 and leaves hdnImgWidth unchanged.
            If IsNumeric(Request.QueryString("iwidth")) Then
                iWidth = CType(Request.QueryString("iwidth"), Integer)
                hdnImgWidth.Value = iWidth
            End If

            ' This must be assigned before the loaders run, because they all read the user's email
            ' or ID from it.
            oUserDetails = oSecurityCheck.UserDetails

            GetUserPhoto(iWidth)
            LoadLinks()
            LoadReports()

        Else
            Response.Redirect("denied.aspx")
        End If

        oSecurityCheck = Nothing

        Me.Page.DataBind()

    End Sub

    ''' <summary>
    ''' Looks for a contact with a photo whose first address (ParentTypeID 2, AddressNumber 1)
    ''' carries the user's email. Only the first returned row is read, so if several contacts share
    ''' that email, no particular one is promised.
    ''' </summary>
    Sub GetUserPhoto(ByVal iWidth As Integer)

        Dim strSQL As String = String.Empty
        strSQL = "SELECT DISTINCT ContactID FROM tbl_VCRMContactPhoto INNER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentTypeID = 2 AND tbl_VCRMAddresses.AddressNumber = 1 AND tbl_VCRMAddresses.ParentID = tbl_VCRMContactPhoto.ContactID " &
                "WHERE EmailAddress1 = @Email"

        Dim db As New SqlDatabase(strConnect)
        Dim cmdCheck As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)
        ' A Nothing email is sent as an empty string rather than a null parameter.
        db.AddInParameter(cmdCheck, "@Email", DbType.String, If(oUserDetails.Email, String.Empty))

        Dim dtrLinks As SqlClient.SqlDataReader = CType(db.ExecuteReader(cmdCheck), SqlClient.SqlDataReader)

        If dtrLinks.Read() = True Then
            If Not IsDBNull(dtrLinks("ContactID")) Then

                hdnHasPhoto.Value = "1"
                ' The cast requires ContactID to come back as a Guid, so the column must be a
                ' uniqueidentifier.
                hdnContactID.Value = CType(dtrLinks("ContactID"), Guid).ToString

            Else
                hdnHasPhoto.Value = "0"
            End If
        Else
            hdnHasPhoto.Value = "0"
        End If

        dtrLinks.Close()
        dtrLinks = Nothing

    End Sub


    Sub LoadLinks()

        Dim strSQL As String = String.Empty
        Dim db As New SqlDatabase(strConnect)
        ' UserID is numeric-formatted into the text. No parameter is used here, unlike
        ' GetUserPhoto.
        strSQL = "SELECT Customisation FROM tbl_Users WHERE UserID = " & oUserDetails.UserID.ToString
        Dim cmdCheck As System.Data.Common.DbCommand = db.GetSqlStringCommand(strSQL)

        Dim dtrCustomisations As SqlClient.SqlDataReader = CType(db.ExecuteReader(cmdCheck), SqlClient.SqlDataReader)

        If dtrCustomisations.Read = True Then
            If Not IsDBNull(dtrCustomisations("Customisation")) Then
                strMyCustomisations = CType(dtrCustomisations("Customisation"), String)
            End If

        End If

        dtrCustomisations.Close()
        dtrCustomisations = Nothing

        If strMyCustomisations <> "" Then

            Dim objTable As New System.Data.DataTable()

            'Create the table columns or fields
            objTable.Columns.Add("Name")
            objTable.Columns.Add("Target")
            objTable.Columns.Add("URL")

            Dim xmlDoc As New XmlDocument()
            ' Malformed XML throws an XmlException here, and nothing in this method catches it.
            xmlDoc.LoadXml(strMyCustomisations)

            ' GetElementsByTagName matches Link elements at any depth, not just direct children of
            ' the root.
            Dim xmlNodelist As XmlNodeList = xmlDoc.GetElementsByTagName("Link")
            For Each xmlNode As XmlNode In xmlNodelist
                ' Both title and target attributes are required, because a missing one gives
                ' Nothing and InnerText then throws. The URL is the element's inner XML with
                ' entities undone. For example, a.aspx?x=1&amp;y=2 becomes a.aspx?x=1&y=2. Values
                ' follow the column order Name, Target, URL.
                objTable.Rows.Add(xmlNode.Attributes.GetNamedItem("title").InnerText, xmlNode.Attributes.GetNamedItem("target").InnerText, XmlToString(xmlNode.InnerXml.ToString))
            Next

            'Convert the table object to dataview
            Dim objView As System.Data.DataView
            objView = objTable.DefaultView

            'Bind the dataview to gridview
            gvMyLinks.DataSource = objView
            gvMyLinks.DataBind()

        End If

    End Sub


    ''' <summary>
    ''' Relies on LoadLinks having already filled strMyCustomisations; it parses the same XML a
    ''' second time.
    ''' </summary>
    Sub LoadReports()

        If strMyCustomisations <> "" Then

            Dim objTable As New System.Data.DataTable()

            'Create the table columns or fields
            objTable.Columns.Add("Name")
            objTable.Columns.Add("URL")
            ' The column order here is Name, URL, Target, which differs from LoadLinks. The
            ' Rows.Add call below follows this order.
            objTable.Columns.Add("Target")

            Dim xmlDoc As New XmlDocument()
            xmlDoc.LoadXml(strMyCustomisations)

            Dim xmlNodelist As XmlNodeList = xmlDoc.GetElementsByTagName("Report")

            Dim strReportName As String = String.Empty
            Dim strTarget As String = String.Empty

            ' The name falls back from the title attribute to the name attribute, and throws if
            ' neither exists. The target defaults to rightFrame1.
            For Each xmlNode As XmlNode In xmlNodelist
                'Insert the records into the Dataset

                If IsNothing(xmlNode.Attributes.GetNamedItem("title")) Then
                    strReportName = xmlNode.Attributes.GetNamedItem("name").InnerText
                Else
                    strReportName = xmlNode.Attributes.GetNamedItem("title").InnerText
                End If

                If IsNothing(xmlNode.Attributes.GetNamedItem("target")) Then
                    strTarget = "rightFrame1"
                Else
                    strTarget = xmlNode.Attributes.GetNamedItem("target").InnerText
                End If

                objTable.Rows.Add(strReportName, XmlToString(xmlNode.InnerXml.ToString), strTarget)

            Next

            'Convert the table object to dataview
            Dim objView As System.Data.DataView
            objView = objTable.DefaultView

            'Bind the dataview to gridview
            gvMyReports.DataSource = objView
            gvMyReports.DataBind()

        End If

    End Sub

    ''' <summary>
    ''' Undoes five entity escapes. &amp;amp; is replaced last so that &amp;amp;lt; becomes the
    ''' literal &amp;lt; and not &lt;. CompareMethod.Text makes matching case-insensitive, so
    ''' &amp;AMP; is decoded too.
    ''' </summary>
    Function XmlToString(ByVal xmlString As String) As String

        xmlString = Replace(xmlString, "&quot;", Microsoft.VisualBasic.Chr(34), , , CompareMethod.Text)
        xmlString = Replace(xmlString, "&#39;", "'", , , CompareMethod.Text)
        xmlString = Replace(xmlString, "&gt;", ">", , , CompareMethod.Text)
        xmlString = Replace(xmlString, "&lt;", "<", , , CompareMethod.Text)
        xmlString = Replace(xmlString, "&amp;", "&", , , CompareMethod.Text)

        Return xmlString

    End Function

    Private Shared Function ScriptLiteral(ByVal strValue As String) As String

        Return System.Web.HttpUtility.JavaScriptStringEncode(strValue).Replace("%", "\u0025")

    End Function

    Sub Bound_MyLinks(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvMyLinks.RowDataBound

        If objArgs.Row.RowType = DataControlRowType.DataRow Then

            Dim objView As System.Data.DataRowView = CType(objArgs.Row.DataItem, System.Data.DataRowView)

            Dim strTarget As String = ""
            Dim strName As String = ""
            Dim strURL As String = ""

            Dim hypLink As HyperLink = CType(objArgs.Row.FindControl("custLink"), HyperLink)

            If Not IsDBNull(objView("Target")) Then strTarget = CType(objView("Target"), String)
            If Not IsDBNull(objView("Name")) Then strName = CType(objView("Name"), String)
            If Not IsDBNull(objView("URL")) Then strURL = CType(objView("URL"), String)

            ' Only targets not handled by script become the HyperLink's Target. For example,
            ' _blank sets Target=_blank and navigates straight to the URL. none leaves Target
            ' unset, and the link also navigates directly.
            If strTarget <> "none" And strTarget <> "modaldialog" And strTarget <> "rightFrame1" And strTarget <> "rightFrame2" And strTarget <> "rightFrameReading" And strTarget <> "leftFrame" Then
                hypLink.Target = strTarget
            End If

            If strName <> "" Then
                hypLink.Text = strName
            Else
                ' A link without a title shows its URL as its text.
                hypLink.Text = strURL
            End If

            If strTarget = "modaldialog" Then
                ' The URL and name are passed as encoded string literals to cmdOpenModalWin. The
                ' four frame names instead go to cmdOpenWinFrame along with the frame name.
                hypLink.NavigateUrl = "javascript:cmdOpenModalWin('" & ScriptLiteral(strURL) & "', '" & ScriptLiteral(strName) & "');"
            ElseIf strTarget = "rightFrame1" Or strTarget = "rightFrame2" Or strTarget = "rightFrameReading" Or strTarget = "leftFrame" Then
                hypLink.NavigateUrl = "javascript:cmdOpenWinFrame('" & ScriptLiteral(strURL) & "', '" & ScriptLiteral(strTarget) & "');"
            Else
                hypLink.NavigateUrl = strURL
            End If

            hypLink.ToolTip = strURL

        End If

    End Sub

    ''' <summary>
    ''' Unlike links, only none and modaldialog suppress Target here. So a frame name such as the
    ''' default rightFrame1 becomes the HyperLink Target, and the report opens as a plain link in
    ''' that named frame.
    ''' </summary>
    Sub Bound_MyReports(ByVal objSender As Object, ByVal objArgs As GridViewRowEventArgs) Handles gvMyReports.RowDataBound

        If objArgs.Row.RowType = DataControlRowType.DataRow Then

            Dim objView As System.Data.DataRowView = CType(objArgs.Row.DataItem, System.Data.DataRowView)

            Dim strTarget As String = ""
            Dim strName As String = ""
            Dim strURL As String = ""
            Dim hypReport As System.Web.UI.WebControls.HyperLink = CType(objArgs.Row.FindControl("hypReport"), System.Web.UI.WebControls.HyperLink)

            If Not IsDBNull(objView("Target")) Then strTarget = CType(objView("Target"), String)
            If Not IsDBNull(objView("Name")) Then strName = CType(objView("Name"), String)
            If Not IsDBNull(objView("URL")) Then strURL = CType(objView("URL"), String)

            If strTarget <> "none" And strTarget <> "modaldialog" Then
                hypReport.Target = strTarget
            End If

            If strName <> "" Then
                hypReport.Text = strName
            Else
                ' An empty name, for example from title="", shows Untitled rather than the URL.
                hypReport.Text = "Untitled"
            End If

            If strTarget = "modaldialog" Then
                hypReport.NavigateUrl = "javascript:cmdOpenModalWin('" & ScriptLiteral(strURL) & "', '" & ScriptLiteral(strName) & "');"
            Else
                hypReport.NavigateUrl = strURL
            End If

            hypReport.ToolTip = strURL

        End If

    End Sub

End Class
