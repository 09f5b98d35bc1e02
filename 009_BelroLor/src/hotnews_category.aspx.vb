' An administrator page for editing hot-news categories, each with Twitter and Facebook address,
' subject and body settings, plus a clickable list of every category. Page_Load first checks the
' user's rights, then either loads a record into the form (first request with a numeric catid) or
' saves the posted form (postback). The hidden field hdnCategoryID carries the record identity
' between requests: a numeric value means update, anything else means insert, and an insert writes
' the new ID back. The four integer fields carry the subject and body choices into the dropdown
' setup methods, so they must be set before those methods run.
Imports BelroLor.SecurityCheck
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class hotnews_category
    Inherits System.Web.UI.Page

#Region " Class Level Variable Declarations "

    ''' <summary>
    ''' Field initializers run in declaration order, so the settings object must exist before
    ''' strConnect reads its connection string on the next line.
    ''' </summary>
    Dim oGlobalSettings As New GlobalSettings
    Dim strConnect As String = oGlobalSettings.ConnectionString
    ''' <summary>
    ''' Its ConnectionString is only assigned in Page_Load, before RunCheck is called.
    ''' </summary>
    Dim oSecurityCheck As New SecurityCheck

    ''' <summary>
    ''' Stored option codes for the Twitter subject and body. GetCategoryDetails fills these on a first
    ''' load, and a save copies in the posted choices; otherwise they stay 0, so the dropdowns show option 0.
    ''' </summary>
    Dim intTwitterSubject As Integer = 0
    Dim intTwitterBody As Integer = 0

    ''' <summary>
    ''' These are the Facebook counterparts of the Twitter codes above. They are filled in the same
    ''' way and read by SetupTwitterSubject and SetupTwitterBody.
    ''' </summary>
    Dim intFacebookSubject As Integer = 0
    Dim intFacebookBody As Integer = 0

#End Region

#Region " Page Events "

    ''' <summary>
    ''' Runs in this order on every request: access check, then load or save, then rebuild the
    ''' dropdowns, then refresh the category list, then data-bind the page.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Make Sure the User has Access Rights by Running it through the Security Check; If not, Redirect to the Denied Page
        oSecurityCheck.ConnectionString = strConnect
        ' Failing either check sends the user to the same denied page. Response.Redirect with only
        ' a URL ends the response, so nothing below runs for that user.
        If Not (oSecurityCheck.RunCheck()) Then
            Response.Redirect("../../denied.aspx")
        Else
            If Not (oSecurityCheck.IsAdministrator()) Then
                Response.Redirect("../../denied.aspx")
            End If
        End If

        ' A missing or non-numeric catid on first load leaves the form blank, and hdnCategoryID
        ' stays non-numeric, so the first save inserts a new row.
        If Not Page.IsPostBack Then

            ' Get the Category ID from the Query String (if available)
            If IsNumeric(Request.QueryString("catid")) Then

                ' this is a standard edit page reload, so read the record from the database and populate the screen.                
                hdnCategoryID.Value = Request.QueryString("catid")

                ' Read in Category Details for Editing and Populate Form 
                GetCategoryDetails()

            End If

        Else
            ' this is a postback from the same page, so save the category details.           

            SetCategoryDetails()

            ' The setup methods clear and rebuild the dropdowns, which would drop the posted
            ' choice. Copying the posted values here keeps them selected after a save. The values
            ' come from the items "0" to "2", so CInt receives a digit.
            intTwitterSubject = CInt(lstTwitterSubject.Value)
            intTwitterBody = CInt(lstTwitterBody.Value)
            intFacebookSubject = CInt(lstFacebookSubject.Value)
            intFacebookBody = CInt(lstFacebookBody.Value)

        End If

        ' Must follow the load or save above, because these calls select items from the integer
        ' fields.
        SetupTwitterSubject()
        SetupTwitterBody()

        ' Runs after any save, so a new or renamed category already appears in the list returned
        ' by this request.
        Show_Category_Listing()

        ' Load up the Data Binding Controls
        Page.DataBind()

    End Sub

#End Region

#Region " Database Populate and Set "

    ''' <summary>
    ''' Reads the row whose ID is in hdnCategoryID, which the caller has already checked with
    ''' IsNumeric. It fills the text boxes and the four option codes, and the dropdowns pick up
    ''' those codes later in Page_Load.
    ''' </summary>
    Sub GetCategoryDetails()

        ' Define the Command String
        Dim strSQL As String = String.Empty

        strSQL = "SELECT * FROM tbl_HotNewsCategories " &
                 "WHERE CategoryID = @CategoryID"

        Dim dbData As SqlDatabase = New SqlDatabase(strConnect)
        Dim dbcmdData As DbCommand = dbData.GetSqlStringCommand(strSQL)
        dbData.AddInParameter(dbcmdData, "CategoryID", SqlDbType.Int, CInt(hdnCategoryID.Value))

        Dim sdrData As SqlDataReader = dbData.ExecuteReader(dbcmdData)

        ' Display values.
        If sdrData.Read() Then

            ' Populate the Field Values
            txtCategoryID.Value = CInt(sdrData("CategoryID")).ToString()

            ' A NULL column gives an empty text box. Otherwise the value is converted to the
            ' control's string Value.
            If Not (IsDBNull(sdrData("CategoryTitle"))) Then txtTitle.Value = sdrData("CategoryTitle") Else txtTitle.Value = ""
            If Not (IsDBNull(sdrData("CategoryDesc"))) Then txtDescription.Value = sdrData("CategoryDesc") Else txtDescription.Value = ""

            If Not (IsDBNull(sdrData("TwitterFrom"))) Then txtTwitterFrom.Value = sdrData("TwitterFrom") Else txtTwitterFrom.Value = ""
            If Not (IsDBNull(sdrData("TwitterTo"))) Then txtTwitterTo.Value = sdrData("TwitterTo") Else txtTwitterTo.Value = ""
            If Not (IsDBNull(sdrData("TwitterCc"))) Then txtTwitterCc.Value = sdrData("TwitterCc") Else txtTwitterCc.Value = ""
            If Not (IsDBNull(sdrData("TwitterBcc"))) Then txtTwitterBcc.Value = sdrData("TwitterBcc") Else txtTwitterBcc.Value = ""
            ' A NULL option code falls back to 0, so its dropdown shows its first option.
            If Not (IsDBNull(sdrData("TwitterSubject"))) Then intTwitterSubject = sdrData("TwitterSubject") Else intTwitterSubject = 0
            If Not (IsDBNull(sdrData("TwitterBody"))) Then intTwitterBody = sdrData("TwitterBody") Else intTwitterBody = 0

            If Not (IsDBNull(sdrData("FacebookFrom"))) Then txtFacebookFrom.Value = sdrData("FacebookFrom") Else txtFacebookFrom.Value = ""
            If Not (IsDBNull(sdrData("FacebookTo"))) Then txtFacebookTo.Value = sdrData("FacebookTo") Else txtFacebookTo.Value = ""
            If Not (IsDBNull(sdrData("FacebookCc"))) Then txtFacebookCc.Value = sdrData("FacebookCc") Else txtFacebookCc.Value = ""
            If Not (IsDBNull(sdrData("FacebookBcc"))) Then txtFacebookBcc.Value = sdrData("FacebookBcc") Else txtFacebookBcc.Value = ""
            If Not (IsDBNull(sdrData("FacebookSubject"))) Then intFacebookSubject = sdrData("FacebookSubject") Else intFacebookSubject = 0
            If Not (IsDBNull(sdrData("FacebookBody"))) Then intFacebookBody = sdrData("FacebookBody") Else intFacebookBody = 0

        Else

            ' No row matched, so the hidden ID is blanked. The next save then takes the insert
            ' branch rather than updating a row that does not exist.
            hdnCategoryID.Value = ""
            txtCategoryID.Value = "Auto"

        End If

        ' Clean up the Database Connection
        sdrData.Close()
        sdrData = Nothing

    End Sub

    ''' <summary>
    ''' Saves the form. A numeric hdnCategoryID runs an UPDATE of that row, and anything else runs
    ''' an INSERT. Both branches bind the same 14 parameters from the form controls, so a new column
    ''' must be added to both lists.
    ''' </summary>
    Sub SetCategoryDetails()

        Dim strSQL As String = String.Empty
        Dim strInsertFields As String = String.Empty
        Dim strInsertValues As String = String.Empty

        Dim dbData As SqlDatabase = New SqlDatabase(strConnect)

        ' For example, "7" updates the row with CategoryID 7, while "" or "Auto" inserts a new
        ' row.
        If IsNumeric(hdnCategoryID.Value) Then

            ' Run the Update
            strSQL = "UPDATE tbl_HotNewsCategories SET " &
                     "CategoryTitle = @CategoryTitle, " &
                     "CategoryDesc = @CategoryDesc, " &
                     "TwitterFrom = @TwitterFrom, " &
                     "TwitterTo = @TwitterTo, " &
                     "TwitterCc = @TwitterCc, " &
                     "TwitterBcc = @TwitterBcc, " &
                     "TwitterSubject = @TwitterSubject, " &
                     "TwitterBody = @TwitterBody, " &
                     "FacebookFrom = @FacebookFrom, " &
                     "FacebookTo = @FacebookTo, " &
                     "FacebookCc = @FacebookCc, " &
                     "FacebookBcc = @FacebookBcc, " &
                     "FacebookSubject = @FacebookSubject, " &
                     "FacebookBody = @FacebookBody  " &
                     "WHERE CategoryID = " & CInt(hdnCategoryID.Value)

            Dim dbcmdUpdateEvent As DbCommand = dbData.GetSqlStringCommand(strSQL)

            ' Specify Parameters
            dbData.AddInParameter(dbcmdUpdateEvent, "CategoryTitle", SqlDbType.NVarChar, txtTitle.Value)
            dbData.AddInParameter(dbcmdUpdateEvent, "CategoryDesc", SqlDbType.NVarChar, txtDescription.Value)

            dbData.AddInParameter(dbcmdUpdateEvent, "TwitterFrom", SqlDbType.NVarChar, txtTwitterFrom.Value)
            dbData.AddInParameter(dbcmdUpdateEvent, "TwitterTo", SqlDbType.NVarChar, txtTwitterTo.Value)
            dbData.AddInParameter(dbcmdUpdateEvent, "TwitterCc", SqlDbType.NVarChar, txtTwitterCc.Value)
            dbData.AddInParameter(dbcmdUpdateEvent, "TwitterBcc", SqlDbType.NVarChar, txtTwitterBcc.Value)
            ' The dropdown values are strings such as "1" and are passed as Int parameters. Their
            ' range is fixed by the items built in the setup methods: 0 to 2 for subjects, 0 to 1
            ' for bodies.
            dbData.AddInParameter(dbcmdUpdateEvent, "TwitterSubject", SqlDbType.Int, lstTwitterSubject.Value)
            dbData.AddInParameter(dbcmdUpdateEvent, "TwitterBody", SqlDbType.Int, lstTwitterBody.Value)

            dbData.AddInParameter(dbcmdUpdateEvent, "FacebookFrom", SqlDbType.NVarChar, txtFacebookFrom.Value)
            dbData.AddInParameter(dbcmdUpdateEvent, "FacebookTo", SqlDbType.NVarChar, txtFacebookTo.Value)
            dbData.AddInParameter(dbcmdUpdateEvent, "FacebookCc", SqlDbType.NVarChar, txtFacebookCc.Value)
            dbData.AddInParameter(dbcmdUpdateEvent, "FacebookBcc", SqlDbType.NVarChar, txtFacebookBcc.Value)
            dbData.AddInParameter(dbcmdUpdateEvent, "FacebookSubject", SqlDbType.Int, lstFacebookSubject.Value)
            dbData.AddInParameter(dbcmdUpdateEvent, "FacebookBody", SqlDbType.Int, lstFacebookBody.Value)

            ' Run the Database Command; Don't need to Return the Value
            dbData.ExecuteNonQuery(dbcmdUpdateEvent)

            ' Tidy Up
            dbcmdUpdateEvent.Dispose()
            ' The command is disposed and the references released once the update has run.
            dbcmdUpdateEvent = Nothing
            dbData = Nothing

        Else

            ' Create the SQL Command String
            strInsertFields = "(CategoryTitle, CategoryDesc, " &
                              "TwitterFrom, TwitterTo, TwitterCc, TwitterBcc, " &
                              "TwitterSubject, TwitterBody, " &
                              "FacebookFrom, FacebookTo, FacebookCc, FacebookBcc, " &
                              "FacebookSubject, FacebookBody)"
            ' The placeholders must stay in the same order as the field list above. The SELECT
            ' appended after VALUES runs in the same batch and returns the ID of the row just
            ' inserted, found through @@IDENTITY.
            strInsertValues = "(@CategoryTitle, @CategoryDesc, " &
                              "@TwitterFrom, @TwitterTo, @TwitterCc, @TwitterBcc, " &
                              "@TwitterSubject, @TwitterBody, " &
                              "@FacebookFrom, @FacebookTo, @FacebookCc, @FacebookBcc, " &
                              "@FacebookSubject, @FacebookBody)"

            ' Write the SQL Statement
            strSQL = "INSERT INTO tbl_HotNewsCategories " & strInsertFields & " Values " & strInsertValues &
                     "SELECT CategoryID FROM tbl_HotNewsCategories WHERE CategoryID = @@IDENTITY"

            ' Pass the SQL and Connection String to the database
            Dim dbcmdInsertEvent As DbCommand = dbData.GetSqlStringCommand(strSQL)

            ' Specify Parameters
            dbData.AddInParameter(dbcmdInsertEvent, "CategoryTitle", SqlDbType.NVarChar, txtTitle.Value)
            ' The parameters are the same as in the update branch, read from the same controls.
            dbData.AddInParameter(dbcmdInsertEvent, "CategoryDesc", SqlDbType.NVarChar, txtDescription.Value)

            dbData.AddInParameter(dbcmdInsertEvent, "TwitterFrom", SqlDbType.NVarChar, txtTwitterFrom.Value)
            dbData.AddInParameter(dbcmdInsertEvent, "TwitterTo", SqlDbType.NVarChar, txtTwitterTo.Value)
            dbData.AddInParameter(dbcmdInsertEvent, "TwitterCc", SqlDbType.NVarChar, txtTwitterCc.Value)
            dbData.AddInParameter(dbcmdInsertEvent, "TwitterBcc", SqlDbType.NVarChar, txtTwitterBcc.Value)
            dbData.AddInParameter(dbcmdInsertEvent, "TwitterSubject", SqlDbType.Int, lstTwitterSubject.Value)
            dbData.AddInParameter(dbcmdInsertEvent, "TwitterBody", SqlDbType.Int, lstTwitterBody.Value)

            dbData.AddInParameter(dbcmdInsertEvent, "FacebookFrom", SqlDbType.NVarChar, txtFacebookFrom.Value)
            dbData.AddInParameter(dbcmdInsertEvent, "FacebookTo", SqlDbType.NVarChar, txtFacebookTo.Value)
            dbData.AddInParameter(dbcmdInsertEvent, "FacebookCc", SqlDbType.NVarChar, txtFacebookCc.Value)
            dbData.AddInParameter(dbcmdInsertEvent, "FacebookBcc", SqlDbType.NVarChar, txtFacebookBcc.Value)
            dbData.AddInParameter(dbcmdInsertEvent, "FacebookSubject", SqlDbType.Int, lstFacebookSubject.Value)
            dbData.AddInParameter(dbcmdInsertEvent, "FacebookBody", SqlDbType.Int, lstFacebookBody.Value)

            ' Grab the ID
            Dim sdrReturnEventID As SqlDataReader = dbData.ExecuteReader(dbcmdInsertEvent)

            ' Populate the Return Category ID
            If sdrReturnEventID.Read() Then
                ' Storing the new ID in the hidden field makes later saves update this row instead
                ' of inserting again. For example, if the insert returns 15, the next postback
                ' runs UPDATE ... WHERE CategoryID = 15.
                hdnCategoryID.Value = CInt(sdrReturnEventID("CategoryID")).ToString()
                txtCategoryID.Value = hdnCategoryID.Value
            End If

            ' Tidy Up
            sdrReturnEventID.Close()
            sdrReturnEventID = Nothing
            ' The reader is closed before the command is disposed.
            dbcmdInsertEvent.Dispose()
            dbcmdInsertEvent = Nothing

        End If

        Exit Sub

    End Sub

#End Region

#Region " Setup Twitter and Facebook Drop Downs "

    ''' <summary>
    ''' Builds both subject dropdowns, Twitter and Facebook, with codes 0 to 2. It then selects the
    ''' stored code, so it must run after intTwitterSubject and intFacebookSubject are set.
    ''' </summary>
    Sub SetupTwitterSubject()

        ' Define the Dropdown Object
        lstTwitterSubject.Items.Clear()
        lstTwitterSubject.Items.Add(New ListItem("No Subject", "0"))
        lstTwitterSubject.Items.Add(New ListItem("Set Subject to News Title", "1"))
        lstTwitterSubject.Items.Add(New ListItem("Set Subject to Body", "2"))
        lstTwitterSubject.Value = intTwitterSubject

        lstFacebookSubject.Items.Clear()
        lstFacebookSubject.Items.Add(New ListItem("No Subject", "0"))
        lstFacebookSubject.Items.Add(New ListItem("Set Subject to News Title", "1"))
        lstFacebookSubject.Items.Add(New ListItem("Set Subject to Body", "2"))
        lstFacebookSubject.Value = intFacebookSubject

    End Sub

    ''' <summary>
    ''' Builds both body dropdowns with codes 0 and 1 and selects the stored codes. It has the same
    ''' ordering rule as SetupTwitterSubject.
    ''' </summary>
    Sub SetupTwitterBody()

        ' Define the Dropdown Object
        lstTwitterBody.Items.Clear()
        lstTwitterBody.Items.Add(New ListItem("No Body", "0"))
        lstTwitterBody.Items.Add(New ListItem("Set Body to News", "1"))
        lstTwitterBody.Value = intTwitterBody

        lstFacebookBody.Items.Clear()
        lstFacebookBody.Items.Add(New ListItem("No Body", "0"))
        lstFacebookBody.Items.Add(New ListItem("Set Body to News", "1"))
        lstFacebookBody.Value = intFacebookBody

    End Sub

#End Region

#Region " Populate Category Listing "

    ''' <summary>
    ''' Loads every category, sorted by title, into the grid and shows the row count in
    ''' lblNumRecords. No filter is applied.
    ''' </summary>
    Sub Show_Category_Listing()

        ' Define the Command String
        Dim strSQL As String = String.Empty
        Dim dbData As Database = New SqlDatabase(strConnect)
        Dim dsData As New Data.DataSet


        ' HasTweet and HasFacebook read "See Details" only when the matching To address is
        ' non-empty. For example, a TwitterTo of NULL or '' gives '' and any text gives "See
        ' Details".
        strSQL = "SELECT CategoryID, CategoryTitle, (CASE WHEN TwitterTo IS NOT NULL AND TwitterTo <> '' THEN 'See Details' ELSE '' END) As HasTweet, " &
                 "(CASE WHEN FacebookTo IS NOT NULL AND FacebookTo <> '' THEN 'See Details' ELSE '' END) As HasFacebook " &
                 "FROM tbl_HotNewsCategories " &
                 "ORDER BY CategoryTitle "

        dsData = dbData.ExecuteDataSet(CommandType.Text, strSQL)

        ' Populate Category List
        gvCategoryList.DataSource = dsData.Tables(0).DefaultView
        ' Binding raises gvCategoryList_RowDataBound once per row, and that handler adds each
        ' row's click script.
        gvCategoryList.DataBind()

        ' Populate the Number of Records Found field                
        lblNumRecords.Text = dsData.Tables(0).Rows.Count

    End Sub

    ''' <summary>
    ''' Header and footer rows are skipped. For a data row with CategoryID 4, the onclick becomes
    ''' "CmdRecordClick(this); CmdRowSelected(4);".
    ''' </summary>
    Protected Sub gvCategoryList_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvCategoryList.RowDataBound

        ' Only Process Data Rows
        If e.Row.RowType = DataControlRowType.DataRow Then

            ' The grid is bound to a DataView, so each data item is a DataRowView and can be
            ' indexed by column name.
            Dim drvLine As DataRowView = CType(e.Row.DataItem, DataRowView)

            ' Get the Item ID
            Dim intID As Integer = CInt(drvLine("CategoryID"))

            ' Set the Click attribute so this record will be selected when clicked
            e.Row.Attributes("onclick") = "CmdRecordClick(this); CmdRowSelected(" & intID.ToString & ");"

        End If

    End Sub

#End Region

End Class
