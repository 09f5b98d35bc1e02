Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

''' <summary>
''' Lists venues one page at a time, sortable by name, location or last update. The sort is kept as
''' a signed number in hdnSortBy so it survives paging postbacks.
''' </summary>
Public Class VenueList
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hdnSortBy As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMaxPages As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDir As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnPrev As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lstPageNum As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btnNext As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lblPageNum As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumPages As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumRecords As System.Web.UI.WebControls.Label
    Protected WithEvents dgVenues As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblSysMsg As System.Web.UI.WebControls.Label
    Protected WithEvents tblPager As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents Table1 As System.Web.UI.HtmlControls.HtmlTable

    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings()
    Dim intRegion As Integer = oGlobalSettings.Region
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String


    Dim intMaxPages As Integer = 0
    Dim intCRMPageSize As Integer = oGlobalSettings.CRMPageSize
    Dim intPageNum As Integer = 1
    Dim intTotalRecords As Integer = 0
    Dim intDirection As Integer

    Protected WithEvents chkShowArchive As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents lblShowArchive As System.Web.UI.HtmlControls.HtmlGenericControl

    Dim objUserDetails As New AlreRen.belroLor.Library.UserDetails


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' Redirect if version is too low
        If Not AppConfiguration.EnableCRMEvents Then
            Response.Redirect("crm_denied.aspx?errorid=1003")
        End If

        objUserDetails.ConnectionString = strConnect

        ' Page size is held to 1..200, so 0 becomes 10 and 500 becomes 200. This also keeps the
        ' page count division below from dividing by zero.
        If intCRMPageSize < 1 Then
            intCRMPageSize = 10
        End If
        If intCRMPageSize > 200 Then
            intCRMPageSize = 200
        End If

        ' Get the user's credentials from the token passed in
        Dim objSecurityCheck As New SecurityCheck
        objSecurityCheck.ConnectionString = strConnect
        ' Response.Redirect with a URL only ends the response, so nothing after a failed check
        ' runs.
        If Not objSecurityCheck.RunCheck Then
            Response.Redirect("crm_denied.aspx?ErrorID=1001")
        ElseIf objSecurityCheck.IsAdministrator Then
            objUserDetails = objSecurityCheck.UserDetails
            objSecurityCheck.UserID = objUserDetails.UserID
        Else
            ' If we're here it means that this user is trying to access this page, but does not have 
            ' access at the module level for CRM..
            Response.Redirect("crm_denied.aspx")
        End If


        Dim intSortBy As Integer
        If Not Page.IsPostBack Then

            ' The following checks locates the sort column and sets it as the hidden field called hdnSortBy
            ' This hidden field is referred to each time to determine how to sort when
            ' paging is occurring
            If IsNumeric(Request.QueryString.Item("SortBy")) Then
                hdnSortBy.Value = Request.QueryString.Item("SortBy")
            End If
            If hdnSortBy.Value = "" Then
                intSortBy = 1
            Else
                intSortBy = hdnSortBy.Value
            End If

            ' The profile check runs on first load and again on every postback.
            CheckSecurityProfile()

            Show_Venues_ByPage(intSortBy)

        Else        ' For all postbacks

            CheckSecurityProfile()

            intSortBy = hdnSortBy.Value
            ' hdnMaxPages holds the page count written by the previous render, so the clamp below
            ' uses that count rather than the current one.
            intMaxPages = hdnMaxPages.Value
            If IsNumeric(hdnDir.Value) Then
                intDirection = CInt(hdnDir.Value)
            End If
            ' Check to see if the user has wanted to go a previous or 
            ' later page
            intPageNum = CInt(lstPageNum.Value) + intDirection

            If intPageNum < 1 Then
                intPageNum = 1
            End If

            If intPageNum > intMaxPages Then
                intPageNum = intMaxPages
            End If

            Show_Venues_ByPage(intSortBy)
        End If

        ' Set values for lables and hidden fields such as MaxPages and PageNum
        ' which is used for Client Side Scripting
        lblPageNum.Text = intPageNum.ToString
        ' This must follow Show_Venues_ByPage, which sets intTotalRecords. For example, 45 records
        ' at 10 per page gives 4.5, rounded up to 5 pages.
        intMaxPages = CInt(Math.Ceiling(intTotalRecords / intCRMPageSize))
        ' Zero records would give zero pages, so at least one page is always shown.
        If intTotalRecords = 0 Then
            intMaxPages = 1
        End If

        lblNumPages.Text = intMaxPages.ToString
        lblNumRecords.Text = intTotalRecords.ToString

        'set paging DDL options
        Call SetPaging()


        ' Set after SetPaging, because SetPaging clears and rebuilds the list.
        lstPageNum.Value = intPageNum.ToString()
        hdnMaxPages.Value = intMaxPages.ToString
        ' The step is reset so that a postback not caused by Prev/Next stays on the same page.
        hdnDir.Value = "0"
        Page.DataBind()

    End Sub

    ''' <summary>
    ''' Rebuilds the page list with one entry per page, where text and value are both the page
    ''' number. Items are zero-based, hence intCounter - 1.
    ''' </summary>
    Public Sub SetPaging()
        'sets page number/selections in DDL
        lstPageNum.Items.Clear()
        Dim intCounter As Integer = 1
        If intMaxPages > 0 Then
            For intCounter = 1 To intMaxPages
                lstPageNum.Items.Add(New ListItem(intCounter, intCounter))
                If intPageNum = intCounter Then
                    lstPageNum.Items(intCounter - 1).Selected = True
                End If
            Next
        Else
            lstPageNum.Items.Add(New ListItem("1", "1"))
        End If

    End Sub

    ''' <summary>
    ''' The size of SortBy picks the column (1 Venue, 2 Location, 3 Last Updated) and its sign picks
    ''' the direction. For example, -2 sorts Location descending.
    ''' </summary>
    Public Sub Show_Venues_ByPage(ByVal SortBy As Integer)

        Dim strCriteria As String
        Dim objDS As DataSet
        ' The arrays run from 0 to 3. Only indexes 1 to 3 are used, one per column.
        Dim arrHdrImg(3), arrHdrCmd(3), arrHdrNames(3) As String
        Dim intCount As Integer
        Dim intNewSort As Integer
        Dim strNewImg As String

        ' Extract criteria 
        strCriteria = ""

        ' Get the records for the current page
        Dim db As New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand

        dbCommand = db.GetStoredProcCommand("sp_Get_Venues_By_Page")
        db.AddInParameter(dbCommand, "ReqCriteria", SqlDbType.NVarChar, strCriteria)
        db.AddInParameter(dbCommand, "SortBy", SqlDbType.Int, Math.Abs(SortBy))
        ' Writing the sort back lets later paging postbacks keep the same order.
        hdnSortBy.Value = SortBy

        If SortBy < 1 Then
            db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, -1)
        Else
            db.AddInParameter(dbCommand, "SortOrder", SqlDbType.Int, 1)
        End If

        db.AddInParameter(dbCommand, "CurrentPage", SqlDbType.Int, intPageNum)
        db.AddInParameter(dbCommand, "PageSize", SqlDbType.Int, intCRMPageSize)
        db.AddOutParameter(dbCommand, "TotalRecords", SqlDbType.Int, 4)
        objDS = db.ExecuteDataSet(dbCommand)

        ' Get the total records back from the Stored Proc.
        intTotalRecords = db.GetParameterValue(dbCommand, "TotalRecords")

        ' Bind this information to the Datagrid 
        dgVenues.DataSource = objDS.Tables(0).DefaultView
        dgVenues.DataBind()

        If intTotalRecords = 0 Then             ' No records found
            ' An empty result resets the page to 1 so the labels and page list stay consistent.
            intPageNum = 1
            lblSysMsg.Visible = True
        Else
            lblSysMsg.Visible = False
        End If


        ' This following code sets the commands for each column header so that sorting
        ' can be achieved with the associated icons
        For intCount = 1 To 3
            ' Clicking the active column again reverses it. For example, with sort 2 the Location
            ' header link carries -2. Other columns carry their positive number, so a first click
            ' sorts ascending.
            If intCount = Math.Abs(SortBy) Then
                intNewSort = SortBy * -1
                If SortBy < 1 Then
                    strNewImg = "<img src=""../../images/descending.png"">"
                Else
                    strNewImg = "<img src=""../../images/ascending.png"">"
                End If
            Else
                intNewSort = intCount
                strNewImg = ""
            End If
            arrHdrCmd(intCount) = intNewSort
            arrHdrImg(intCount) = strNewImg
        Next

        arrHdrNames(1) = "Venue"
        arrHdrNames(2) = "Location"
        arrHdrNames(3) = "Last Updated"

        ' Create the Header for each column. Note this also sets the proper
        ' commands that will allow sorting to occur
        For intCount = 1 To 3
            ' Grid columns are zero-based. The first three must be Venue, Location and Last
            ' Updated, in that order.
            dgVenues.Columns(intCount - 1).HeaderText = "<a href=""javascript:CmdSort(" & arrHdrCmd(intCount) & ");"" style=""text-decoration: none;""title=""Click to sort"">" & arrHdrNames(intCount) & "</a>&nbsp;" & arrHdrImg(intCount)
        Next

    End Sub


    ''' <summary>
    ''' True only when a row with this VenueID has ToBeDeleted = 1. An unknown ID gives False. This
    ''' runs one query per bound row.
    ''' </summary>
    Public Function VenueMarkedToDelete(ByVal VenueID As String) As Boolean

        ' Checks to see if this Venue is marked for delete
        Dim TBD As Boolean = False

        strSQL = "Select ToBeDeleted " & _
                 "From tbl_VCRMVenue " & _
                 "Where VenueID = @VenueID AND " & _
                       "ToBeDeleted = 1"

        Dim db As New SqlDatabase(strConnect)
        Dim dbCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(dbCommand, "VenueID", SqlDbType.NVarChar, VenueID)

        Dim dtr As SqlDataReader = db.ExecuteReader(dbCommand)
        If dtr.Read() Then
            TBD = True
        End If
        dtr.Close()

        Return (TBD)

    End Function

    ''' <summary>
    ''' Fills each data row and sets its click handlers. Header, footer and other item types are
    ''' skipped.
    ''' </summary>
    Public Sub Bound_Venues(ByVal objSender As Object, ByVal objArgs As DataGridItemEventArgs)


        Dim drvVenues As DataRowView
        Dim lblShowVenue_Title As Label
        Dim lblLocation_Title As Label
        Dim lblLastUpdated As Label

        Dim booToBeDeleted As Boolean


        ' The Following simply Grabs, for each row that's about to be
        ' displayed, the VenueID which will be passed as a parameter
        ' to the RowClick Sub Routine (click the row for PopUp Window)
        If objArgs.Item.ItemType = ListItemType.Item Or objArgs.Item.ItemType = ListItemType.AlternatingItem Then
            drvVenues = objArgs.Item.DataItem


            ' Checks to see if this Venue is marked for delete, and if it is, it changes the 
            ' color of the row
            booToBeDeleted = VenueMarkedToDelete(drvVenues.Item("VenueID").ToString)

            Dim fmtDate As New DateFormatTools(strConnect)
            fmtDate.Region = oGlobalSettings.Region

            lblShowVenue_Title = CType(objArgs.Item.FindControl("lblVenue"), Label)
            lblLocation_Title = CType(objArgs.Item.FindControl("lblLocation"), Label)
            lblLastUpdated = CType(objArgs.Item.FindControl("lblLastUpdated"), Label)

            objArgs.Item.Attributes("style") = "cursor:'default'" ' When mouse over jsut display normal mouse arrow
            ' LCase turns the Boolean into a JavaScript true/false literal.
            objArgs.Item.Attributes("onclick") = "CmdRecordClick(this, '" & drvVenues.Item("VenueID").ToString & "', " & LCase(booToBeDeleted) & ");"
            objArgs.Item.Attributes("ondblclick") = "CmdDoubleClick();"    'causes row to be 'clicked'

            ' A NULL column shows as empty text instead of failing the conversion.
            If Not IsDBNull(drvVenues.Item("VenueName1")) Then
                lblShowVenue_Title.Text = Server.HtmlEncode(drvVenues.Item("VenueName1").ToString)
            Else
                lblShowVenue_Title.Text = ""
            End If

            If Not IsDBNull(drvVenues.Item("VenueLocation1")) Then
                lblLocation_Title.Text = Server.HtmlEncode(drvVenues.Item("VenueLocation1").ToString)
            Else
                lblLocation_Title.Text = ""
            End If

            If Not IsDBNull(drvVenues.Item("LastUpdated")) Then
                lblLastUpdated.Text = fmtDate.DisplayFormat(CDate(drvVenues.Item("LastUpdated")), True)
            Else
                lblLastUpdated.Text = ""
            End If

            ' This replaces the whole style attribute, including the cursor style set above, so it
            ' must come after it.
            If booToBeDeleted = True Then objArgs.Item.Attributes("style") = "color: #FFFFFF; background-color: #A9054A"

        End If

    End Sub


    ''' <summary>
    ''' The three checks run in order, and the first failure redirects. An empty group string means
    ''' the user has no security data at all.
    ''' </summary>
    Public Sub CheckSecurityProfile()

        Dim objSecurityProfile As New AlreRen.belroLor.Library.CRMSecurityProfile
        objSecurityProfile.ConnectionString = strConnect
        objSecurityProfile.UserID = objUserDetails.UserID
        Dim int_DefaultCRMSecurityProfileID As Integer = oGlobalSettings.DefaultCRMSecurityProfileID

        ' Check to see if the user has any rights as far as Security Profiles are concerned in CRM.
        If objSecurityProfile.UserHasSecurityGroup = "" Then
            ' User has no security data
            Response.Redirect("crm_denied.aspx?errorid=1002")
        ElseIf objSecurityProfile.UserInSecurityGroup(int_DefaultCRMSecurityProfileID) = False Then
            ' If the user is trying to get to this page but do not have rights to VIEW 
            ' it as far as Security Profile. Sends the user to the main menu
            Response.Redirect("crm_denied.aspx")
        ElseIf Not objSecurityProfile.CanViewRecords Then
            Response.Redirect("crm_denied.aspx")
        End If

        objSecurityProfile = Nothing

    End Sub
End Class
