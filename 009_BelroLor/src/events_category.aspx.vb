' Provides an administrator page that lists event categories and creates or edits one category,
' including its Twitter and Facebook From/To/Cc/Bcc text and subject and body choices. Page_Load
' loads the category named by the catid query string on the first request, and saves the form on a
' postback. The integer fields carry the subject and body choices from the database or the posted
' form into the dropdowns. SetupTwitterSubject and SetupTwitterBody rebuild those dropdowns, so
' they must run after loading or saving. The hidden category ID decides between update and insert,
' and the category grid is re-queried on every request.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Public Class events_category
    Inherits System.Web.UI.Page
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Field initializers run in declaration order, so oGlobalSettings must stay declared above
    ''' this line or the connection string cannot be read.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.ConnectionString
    Private oSecurityCheck As New SecurityCheck
    ''' <summary>
    ''' These four values hold the chosen option values for the subject and body dropdowns; 0
    ''' matches the "No Subject" and "No Body" items, so a new category defaults to those.
    ''' </summary>
    Dim intTwitterSubject As Integer = 0
    Dim intTwitterBody As Integer = 0
    Dim intFacebookSubject As Integer = 0
    Dim intFacebookBody As Integer = 0

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Use This For Page Security Check
        oSecurityCheck.ConnectionString() = strConnect
        ' Users who fail the general check or are not administrators are sent to the denied page,
        ' and Response.Redirect without a second argument ends the response, so the code below
        ' runs only for administrators.
        If oSecurityCheck.RunCheck = False Then
            Response.Redirect("../../denied.aspx")
        Else
            'Settings For This Page
            If oSecurityCheck.IsAdministrator = False Then
                Response.Redirect("../../denied.aspx")
            End If
        End If
        'Use This For Page Security Check

        If Not Page.IsPostBack Then
            ' A missing or non-numeric catid leaves the hidden ID empty and the form blank, so the
            ' next save inserts a new category.
            If IsNumeric(Request.QueryString("catid")) Then
                hdnCategoryID.Value = Request.QueryString("catid")
                GetCategoryDetails()
            End If
        Else : SetCategoryDetails()
            ' Keep the posted choices so the rebuilt lists show what was just saved.
            intTwitterSubject = CInt(lstTwitterSubject.Value)
            intTwitterBody = CInt(lstTwitterBody.Value)
            intFacebookSubject = CInt(lstFacebookSubject.Value)
            intFacebookBody = CInt(lstFacebookBody.Value)
        End If

        ' Both setup methods clear and refill their lists from the integer fields, so they must
        ' follow the load or save step above, or the lists would show 0.
        SetupTwitterSubject()
        SetupTwitterBody()

        ' The listing is re-queried after any save, so a new or renamed category appears in the
        ' grid on the same response.
        Show_Category_Listing()

        Page.DataBind()
    End Sub

    Sub GetCategoryDetails()
        Dim strSQL As String = String.Empty
        Dim dr As SqlDataReader
        Dim db As Database = New SqlDatabase(strConnect)
        Dim dbCommand As Common.DbCommand


        strSQL = "SELECT * FROM tbl_EventCategories WHERE CategoryID = @CategoryID"

        dbCommand = db.GetSqlStringCommand(strSQL)
        ' CDbl throws on non-numeric text; Page_Load only calls this method after checking that
        ' the value is numeric.
        db.AddInParameter(dbCommand, "CategoryID", DbType.Double, CDbl(hdnCategoryID.Value))

        dr = db.ExecuteReader(dbCommand)
        ' When no row has this ID, the hidden ID is cleared and "Auto" is shown, so saving the
        ' form creates a new record instead of updating a missing one.
        If dr.Read Then
            txtCategoryID.Value = CInt(dr("CategoryID")).ToString

            ' NULL text columns become empty strings, and NULL subject or body choices become 0,
            ' so each field is reset even when the row is partly empty.
            If Not IsDBNull(dr("CategoryTitle")) Then
                txtTitle.Value = CStr(dr("CategoryTitle"))
            Else : txtTitle.Value = ""
            End If
            If Not IsDBNull(dr("CategoryDesc")) Then
                txtDescription.Value = CStr(dr("CategoryDesc"))
            Else : txtDescription.Value = ""
            End If

            If Not IsDBNull(dr("TwitterFrom")) Then
                txtTwitterFrom.Value = CStr(dr("TwitterFrom"))
            Else : txtTwitterFrom.Value = ""
            End If
            If Not IsDBNull(dr("TwitterTo")) Then
                txtTwitterTo.Value = CStr(dr("TwitterTo"))
            Else : txtTwitterTo.Value = ""
            End If
            If Not IsDBNull(dr("TwitterCc")) Then
                txtTwitterCc.Value = CStr(dr("TwitterCc"))
            Else : txtTwitterCc.Value = ""
            End If
            If Not IsDBNull(dr("TwitterBcc")) Then
                txtTwitterBcc.Value = CStr(dr("TwitterBcc"))
            Else : txtTwitterBcc.Value = ""
            End If

            If Not IsDBNull(dr("TwitterSubject")) Then
                intTwitterSubject = CInt(dr("TwitterSubject"))
            Else : intTwitterSubject = 0
            End If
            If Not IsDBNull(dr("TwitterBody")) Then
                intTwitterBody = CInt(dr("TwitterBody"))
            Else : intTwitterBody = 0
            End If

            If Not IsDBNull(dr("FacebookFrom")) Then
                txtFacebookFrom.Value = CStr(dr("FacebookFrom"))
            Else : txtFacebookFrom.Value = ""
            End If
            If Not IsDBNull(dr("FacebookTo")) Then
                txtFacebookTo.Value = CStr(dr("FacebookTo"))
            Else : txtFacebookTo.Value = ""
            End If
            If Not IsDBNull(dr("FacebookCc")) Then
                txtFacebookCc.Value = CStr(dr("FacebookCc"))
            Else : txtFacebookCc.Value = ""
            End If
            If Not IsDBNull(dr("FacebookBcc")) Then
                txtFacebookBcc.Value = CStr(dr("FacebookBcc"))
            Else : txtFacebookBcc.Value = ""
            End If

            If Not IsDBNull(dr("FacebookSubject")) Then
                intFacebookSubject = CInt(dr("FacebookSubject"))
            Else : intFacebookSubject = 0
            End If
            If Not IsDBNull(dr("FacebookBody")) Then
                intFacebookBody = CInt(dr("FacebookBody"))
            Else : intFacebookBody = 0
            End If

        Else
            hdnCategoryID.Value = ""
            txtCategoryID.Value = "Auto"
        End If
        dr.Close()
        dr = Nothing
    End Sub

    Sub SetCategoryDetails()

        Dim strSQL As String = String.Empty
        Dim strField As String = String.Empty
        Dim strValue As String = String.Empty
        Dim dr As SqlDataReader
        Dim db As SqlDatabase = New SqlDatabase(strConnect)

        Dim dbCommand As Common.DbCommand


        '--------------------------
        ' UPDATE
        '--------------------------
        If IsNumeric(hdnCategoryID.Value) Then
            ' The ID is added to the SQL as the text of CInt, so a hidden value of "12" gives
            ' "WHERE CategoryID = 12".
            strSQL = "UPDATE tbl_EventCategories SET CategoryTitle = @CategoryTitle, CategoryDesc = @CategoryDesc, TwitterFrom = @TwitterFrom, TwitterTo = @TwitterTo, TwitterCc = @TwitterCc, TwitterBcc = @TwitterBcc, TwitterSubject = @TwitterSubject, TwitterBody = @TwitterBody, FacebookFrom = @FacebookFrom, FacebookTo = @FacebookTo, FacebookCc = @FacebookCc, FacebookBcc = @FacebookBcc, FacebookSubject = @FacebookSubject, FacebookBody = @FacebookBody  WHERE CategoryID = " & CInt(hdnCategoryID.Value).ToString
            dbCommand = db.GetSqlStringCommand(strSQL)
            '--------------------------
            ' INSERT
            '--------------------------
        Else
            strField = "(CategoryTitle, CategoryDesc, TwitterFrom, TwitterTo, TwitterCc, TwitterBcc, TwitterSubject, TwitterBody, FacebookFrom, FacebookTo, FacebookCc, FacebookBcc, FacebookSubject, FacebookBody)"
            strValue = "(@CategoryTitle, @CategoryDesc, @TwitterFrom, @TwitterTo, @TwitterCc, @TwitterBcc, @TwitterSubject, @TwitterBody, @FacebookFrom, @FacebookTo, @FacebookCc, @FacebookBcc, @FacebookSubject, @FacebookBody)"

            ' The INSERT and the SELECT run as one batch, and the SELECT returns the ID the insert
            ' just generated, so the reader below can read it.
            strSQL = "INSERT INTO tbl_EventCategories " & strField & " Values " & strValue & "SELECT CategoryID FROM tbl_EventCategories WHERE CategoryID = @@IDENTITY"


            dbCommand = db.GetSqlStringCommand(strSQL)
        End If

        '--------------------
        'Parameter Section
        '--------------------
        db.AddInParameter(dbCommand, "CategoryTitle", SqlDbType.NVarChar, txtTitle.Value)
        ' The same parameter names serve both statements, so this section is shared by the update
        ' and insert paths.
        db.AddInParameter(dbCommand, "CategoryDesc", SqlDbType.NVarChar, txtDescription.Value)
        db.AddInParameter(dbCommand, "TwitterFrom", SqlDbType.NVarChar, txtTwitterFrom.Value)
        db.AddInParameter(dbCommand, "TwitterTo", SqlDbType.NVarChar, txtTwitterTo.Value)
        db.AddInParameter(dbCommand, "TwitterCc", SqlDbType.NVarChar, txtTwitterCc.Value)
        db.AddInParameter(dbCommand, "TwitterBcc", SqlDbType.NVarChar, txtTwitterBcc.Value)
        ' The dropdowns post their option values as text such as "0", "1" or "2", and these are
        ' sent as integer parameters.
        db.AddInParameter(dbCommand, "TwitterSubject", SqlDbType.Int, lstTwitterSubject.Value)
        db.AddInParameter(dbCommand, "TwitterBody", SqlDbType.Int, lstTwitterBody.Value)
        db.AddInParameter(dbCommand, "FacebookFrom", SqlDbType.NVarChar, txtFacebookFrom.Value)
        db.AddInParameter(dbCommand, "FacebookTo", SqlDbType.NVarChar, txtFacebookTo.Value)
        db.AddInParameter(dbCommand, "FacebookCc", SqlDbType.NVarChar, txtFacebookCc.Value)
        db.AddInParameter(dbCommand, "FacebookBcc", SqlDbType.NVarChar, txtFacebookBcc.Value)
        db.AddInParameter(dbCommand, "FacebookSubject", SqlDbType.Int, lstFacebookSubject.Value)
        db.AddInParameter(dbCommand, "FacebookBody", SqlDbType.Int, lstFacebookBody.Value)

        ' An update returns no rows, while an insert must read back the new ID.
        If IsNumeric(hdnCategoryID.Value) Then
            db.ExecuteNonQuery(dbCommand)
            dbCommand.Dispose()
            dbCommand = Nothing
            db = Nothing
        Else
            dr = db.ExecuteReader(dbCommand)
            If dr.Read Then
                ' Storing the new ID in the hidden field makes the next postback take the update
                ' path, so saving again does not insert a duplicate category.
                hdnCategoryID.Value = CInt(dr("CategoryID")).ToString
                txtCategoryID.Value = hdnCategoryID.Value
            End If
            dr.Close()
            dr = Nothing
            dbCommand.Dispose()
            dbCommand = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Fills the Facebook subject list as well as the Twitter one, with the same options 0 to 2,
    ''' and selects the stored or posted choice.
    ''' </summary>
    Sub SetupTwitterSubject()
        lstTwitterSubject.Items.Clear()
        lstTwitterSubject.Items.Add(New ListItem("No Subject", "0"))
        lstTwitterSubject.Items.Add(New ListItem("Set Subject to Event Title", "1"))
        lstTwitterSubject.Items.Add(New ListItem("Set Subject to Body", "2"))
        lstTwitterSubject.Value = intTwitterSubject

        lstFacebookSubject.Items.Clear()
        lstFacebookSubject.Items.Add(New ListItem("No Subject", "0"))
        lstFacebookSubject.Items.Add(New ListItem("Set Subject to Event Title", "1"))
        lstFacebookSubject.Items.Add(New ListItem("Set Subject to Body", "2"))
        lstFacebookSubject.Value = intFacebookSubject
    End Sub

    ''' <summary>
    ''' Body lists offer only 0 and 1, and the Twitter and Facebook lists are built the same way.
    ''' </summary>
    Sub SetupTwitterBody()
        lstTwitterBody.Items.Clear()
        lstTwitterBody.Items.Add(New ListItem("No Body", "0"))
        lstTwitterBody.Items.Add(New ListItem("Set Body to Event", "1"))
        lstTwitterBody.Value = intTwitterBody

        lstFacebookBody.Items.Clear()
        lstFacebookBody.Items.Add(New ListItem("No Body", "0"))
        lstFacebookBody.Items.Add(New ListItem("Set Body to Event", "1"))
        lstFacebookBody.Value = intFacebookBody
    End Sub

    Sub Show_Category_Listing()
        Dim strSQL As String = String.Empty
        Dim ds As DataSet
        Dim db As Database = New SqlDatabase(strConnect)


        ' HasTweet and HasFacebook show "See Details" only when the matching To column is neither
        ' NULL nor empty; otherwise the cell stays blank.
        strSQL = "SELECT CategoryID, CategoryTitle, (CASE WHEN TwitterTo IS NOT NULL AND TwitterTo <> '' THEN 'See Details' ELSE '' END) As HasTweet, (CASE WHEN FacebookTo IS NOT NULL AND FacebookTo <> '' THEN 'See Details' ELSE '' END) As HasFacebook FROM tbl_EventCategories ORDER BY CategoryTitle "

        ds = New DataSet
        ds = db.ExecuteDataSet(CommandType.Text, strSQL)

        gvCategoryList.DataSource = ds.Tables(0).DefaultView()
        gvCategoryList.DataBind()

        ' The count shows how many categories the query returned.
        lblNumRecords.Text = ds.Tables(0).Rows.Count
    End Sub

    Protected Sub gvCategoryList_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles gvCategoryList.RowDataBound
        ' Only data rows get the click handler; header and footer rows have no DataItem to read an
        ' ID from.
        If (e.Row.RowType = DataControlRowType.DataRow) Then
            Dim id As Integer = CInt(CType(e.Row.DataItem, DataRowView)("CategoryID"))
            ' Clicking a row calls the page's client script functions CmdRecordClick and
            ' CmdRowSelected with that row's category ID, for example "CmdRowSelected(7);".
            e.Row.Attributes("onclick") = "CmdRecordClick(this); CmdRowSelected(" + id.ToString() + ");"
        End If
    End Sub

End Class
