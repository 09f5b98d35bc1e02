' Edits which users are assigned to a timesheet record, identified by a record ID and a record
' type. The first request reads both values from the query string and keeps them in hidden fields.
' It then lists the current assignees and writes their IDs as a comma-separated string into
' hdnCurrentList. A postback reads the IDs back from the hidden fields, replaces all stored
' assignments with the IDs in hdnNewList, and transfers to close.htm. Security and licence checks
' run first on every request.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common

Partial Class timesheet_assignment
    Inherits System.Web.UI.Page

    Dim intRecordID As Integer = 0
    Dim intRecordTypeID As Integer = 1
    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strConnect As String = oGlobalSettings.ConnectionString

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Response.Redirect with no second argument ends the response, so a failed security check
        ' stops the request before the licence check runs.
        If (New SecurityCheck() With {.ConnectionString = strConnect}).RunCheck = False Then
            Response.Redirect("../../denied.aspx")
        End If

        Dim myDeny As Boolean = False
        Dim oLicense As New AlreRen.belroLor.Library.ApplicationLicense

        oLicense.ConnectionString = strConnect
        If oLicense.CheckLicenseKey("") = True Then
            myDeny = oLicense.CheckModule(16) ' Deny, if no module
        End If

        oLicense = Nothing

        ' As above, a False myDeny, including a failed licence key check, ends the request here.
        If myDeny = False Then
            Response.Redirect("../../LicenseRestriction.aspx?moduleid=16")
        End If

        If Page.IsPostBack = False Then

            intRecordID = CInt(Request.QueryString("recordid"))
            intRecordTypeID = CInt(Request.QueryString("recordtypeid"))

            hdnRecordID.Value = CStr(intRecordID)
            hdnRecordTypeID.Value = CStr(intRecordTypeID)

            Call Get_CurrentAssignees()

        Else

            ' On postback the record is identified by the hidden fields written on first load, not
            ' by the query string.
            intRecordID = CInt(hdnRecordID.Value)
            intRecordTypeID = CInt(hdnRecordTypeID.Value)

            Call Save_CurrentAssignees()
            ' Server.Transfer ends this page's execution, so Page.DataBind below runs only on the
            ' first load.
            Server.Transfer("../../close.htm")

        End If

        Page.DataBind()

    End Sub

    Sub Get_CurrentAssignees()

        Dim strSQL As String = ""
        Dim oDataSet As DataSet
        Dim iCounter As Integer = 0

        strSQL = "SELECT tbl_Users.UserID, tbl_Users.FirstName + ' ' + tbl_Users.LastName As FullName " & _
                 "FROM tbl_TimesheetUsers INNER JOIN tbl_Users ON tbl_Users.UserID = tbl_TimesheetUsers.UserID " & _
                 "WHERE tbl_TimesheetUsers.RecordTypeID = " & intRecordTypeID.ToString & " AND tbl_TimesheetUsers.RecordID = " & intRecordID.ToString & " " & _
                 "ORDER BY tbl_Users.LastName, tbl_Users.FirstName"

        Dim oDatabase As New SqlDatabase(strConnect)
        oDataSet = oDatabase.ExecuteDataSet(CommandType.Text, strSQL)

        Me.lstCurrentUsers.DataSource = oDataSet.Tables(0).DefaultView
        Me.lstCurrentUsers.DataTextField = oDataSet.Tables(0).Columns("FullName").ColumnName
        Me.lstCurrentUsers.DataValueField = oDataSet.Tables(0).Columns("UserID").ColumnName
        Me.lstCurrentUsers.DataBind()

        iCounter = 0

        hdnCurrentList.Value = ""

        ' Appends each UserID followed by a comma, in the same last-name and first-name order as
        ' the list.
        Do While iCounter <= (oDataSet.Tables(0).Rows.Count - 1)

            hdnCurrentList.Value = hdnCurrentList.Value & CStr(oDataSet.Tables(0).Rows(iCounter).Item("UserID")) & ","

            iCounter += 1

        Loop

        ' Drops the trailing comma, so users 5 and 9 give "5,9," and then "5,9". With no rows the
        ' value stays empty.
        If hdnCurrentList.Value <> "" Then hdnCurrentList.Value = Left(hdnCurrentList.Value, hdnCurrentList.Value.Length - 1)

        oDataSet.Dispose()
        oDataSet = Nothing

    End Sub

    Sub Save_CurrentAssignees()

        Dim strSQL As String = ""
        Dim oDatabase As SqlDatabase
        Dim iCounter As Integer = -1
        Dim strItem() As String

        ' Every existing assignment for the record is deleted first, so hdnNewList must hold the
        ' complete new set, and an empty hdnNewList leaves the record with no assignees.
        strSQL = "DELETE FROM tbl_TimesheetUsers WHERE RecordID = " & intRecordID.ToString & " AND RecordTypeID = " & intRecordTypeID.ToString
        oDatabase = New SqlDatabase(strConnect)
        oDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

        If hdnNewList.Value <> "" Then

            strItem = Split(hdnNewList.Value, ",")

            iCounter = 0

            Do While iCounter <= strItem.Length - 1

                ' Each item goes through CInt, so a non-numeric entry throws, leaving in place the
                ' rows inserted before it.
                strSQL = "INSERT INTO tbl_TimesheetUsers (RecordID, RecordTypeID, UserID) Values (" & intRecordID & ", " & intRecordTypeID & ", " & CInt(strItem(iCounter)) & ")"

                oDatabase = New SqlDatabase(strConnect)
                oDatabase.ExecuteNonQuery(CommandType.Text, strSQL)

                iCounter += 1

            Loop

        End If

    End Sub

End Class
