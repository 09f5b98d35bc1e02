' Lets the signed-in user pick a timezone and a region from two dropdowns filled from lookup
' tables, then saves both to that user's tbl_Users row. Page_Load runs the security check on every
' request; on failure it redirects to denied.aspx, otherwise it keeps the user ID and UserDetails.
' On the first load, DisplayTimezones and DisplayRegions fill the lists and preselect the user's
' stored values. On a postback, UpdateTimezone writes the selections, reports the outcome through
' hdnUpdated and lblError, and the session is then abandoned.
Imports System.Data
Imports System.Data.Common
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Partial Class user_timezone
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    Public oGlobalSettings As New GlobalSettings
    ''' <summary>
    ''' VB initializes fields in declaration order, so oGlobalSettings above already exists when
    ''' this initializer reads it.
    ''' </summary>
    Dim strConnect As String = oGlobalSettings.ConnectionString
    ''' <summary>
    ''' Set from the security check in Page_Load; both Display methods read the stored timezone and
    ''' region from it.
    ''' </summary>
    Dim objUser As UserDetails

#End Region

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' security check
        Dim intUserID As Integer = -1
        Dim oCheck As SecurityCheck = New SecurityCheck
        oCheck.ConnectionString = strConnect

        If Not oCheck.RunCheck Then
            ' Response.Redirect ends the response, so a denied request goes no further.
            Response.Redirect("denied.aspx")
        Else
            intUserID = oCheck.UserID
            lblUsername.Text = oCheck.UserDetails.Username
            objUser = oCheck.UserDetails
        End If

        oCheck = Nothing

        ' The lists are filled only on the first load; a postback goes straight to saving the
        ' submitted selections.
        If Not Page.IsPostBack Then
            Call DisplayTimezones()
            Call DisplayRegions()
        Else
            ' update timezone if applicable
            Call UpdateTimezone(intUserID)
            ' Abandoned after each postback, whether or not the update succeeded.
            Session.Abandon()
        End If

    End Sub

    Public Sub DisplayTimezones()

        'This function displays timezone dropdown tz

        Dim db As Database = New SqlDatabase(strConnect)

        Dim strSQL

        ' Sorted by offset minutes, from the most negative offset to the most positive; each item
        ' shows the label and stores the name as its value.
        strSQL = "SELECT TimezoneName, TimezoneLabel FROM tbl_Timezone " & _
            "ORDER BY TimezoneOffsetMinutes "

        Dim dr As SqlClient.SqlDataReader = DirectCast(db.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

        While dr.Read()
            lstTimezone.Items.Add(New ListItem(CStr(dr("TimezoneLabel")), CStr(dr("TimezoneName"))))
        End While

        dr.Close()
        dr = Nothing

        lstTimezone.DataBind()

        ' The placeholder is inserted after the items, so it sits first. If the stored value
        ' matches no item, FindByValue returns Nothing, IndexOf gives -1 and the list is left with
        ' no selection.
        lstTimezone.Items.Insert(0, New ListItem("{ Select Below }", ""))
        lstTimezone.SelectedIndex = lstTimezone.Items.IndexOf(lstTimezone.Items.FindByValue(objUser.UserTimezone))

    End Sub

    Public Sub DisplayRegions()

        'This function displays region dropdown

        Dim db As Database = New SqlDatabase(strConnect)

        Dim strSQL

        ' Culture names become item values and display names the visible text, sorted
        ' alphabetically by display name.
        strSQL = "SELECT Name, DisplayName FROM tbl_CultureInfo " & _
            "ORDER BY DisplayName "

        Dim dr As SqlClient.SqlDataReader = DirectCast(db.ExecuteReader(CommandType.Text, strSQL), SqlClient.SqlDataReader)

        While dr.Read()
            lstRegion.Items.Add(New ListItem(CStr(dr("DisplayName")), CStr(dr("Name"))))
        End While

        dr.Close()
        dr = Nothing

        lstRegion.DataBind()

        lstRegion.Items.Insert(0, New ListItem("{ Select Below }", ""))
        ' Preselects the user's stored region the same way the timezone list does.
        lstRegion.SelectedIndex = lstRegion.Items.IndexOf(lstRegion.Items.FindByValue(objUser.UserRegion))

    End Sub

    ''' <summary>
    ''' Writes both selected values as parameters for the user ID found by the security check. On
    ''' success hdnUpdated becomes "1"; any exception clears it and puts the exception's source and
    ''' message in lblError instead of propagating.
    ''' </summary>
    Public Sub UpdateTimezone(ByVal intUserID As Integer)

        Try
            Dim strSQL As String = String.Empty
            strSQL = "UPDATE tbl_Users SET UserTimezone = @UserTimezone, UserRegion = @UserRegion WHERE UserID = " & intUserID.ToString

            Dim db As Database = New SqlDatabase(strConnect)
            Dim cmd As DbCommand = db.GetSqlStringCommand(strSQL)
            db.AddInParameter(cmd, "@UserTimezone", DbType.String, lstTimezone.SelectedValue)
            db.AddInParameter(cmd, "@UserRegion", DbType.String, lstRegion.SelectedValue)
            db.ExecuteNonQuery(cmd)

            hdnUpdated.Value = "1"
        Catch ex As Exception
            hdnUpdated.Value = ""
            lblError.Text = "An error occurred while trying to update.<br />Source: " & ex.Source & "<br />Message: " & ex.Message & "<br />"
        End Try

    End Sub

End Class
