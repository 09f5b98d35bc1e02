' Looks up one record number across calls, problems, change requests and tasks, and shows a "Goto"
' link for each kind of record that uses it. Page_Load first sends users with no session user to
' the logon page. On first load it stores the query-string id in hdnRecordID, which
' CheckRecordEntity reads as its query parameter. CheckRecordEntity counts the matched kinds in
' intRecordCount, and Page_Load then copies that count into hdnRecordCount.
Option Strict On
Option Explicit On
Imports System.Configuration
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports AlreRen.belroLor.Library

Public Class goto_record
    Inherits System.Web.UI.Page

#Region "Variables"

    ''' <summary>
    ''' The connection string is read from configuration each time the page object is built, so
    ''' every request gets its own value.
    ''' </summary>
    Dim strConnect As String = ConfigurationManager.ConnectionStrings("SqlServerConnectionString").ConnectionString
    ''' <summary>
    ''' The count starts at zero on each request and rises once per distinct record kind found, so
    ''' it ranges from 0 to 4.
    ''' </summary>
    Dim intRecordCount As Integer = 0

    Public oGlobalSettings As New GlobalSettings
#End Region

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If IsNothing(Session("HD_USER")) Then
            ' The original query string is appended so the logon page can return the user to this
            ' same record.
            Response.Redirect("ntautologon.aspx?requrl=goto_record.aspx?" & Request.ServerVariables("QUERY_STRING"))
        End If

        If Not Page.IsPostBack Then
            '1. Retrieve variables from querystring
            Me.hdnRecordID.Value = Request.QueryString("recordid")
            CheckRecordEntity()
            ' This must run after CheckRecordEntity, because the count is only filled while
            ' reading the results; it stays 0 when no table matches.
            Me.hdnRecordCount.Value = CType(intRecordCount, String)
        End If
        Page.DataBind()
    End Sub

    Sub CheckRecordEntity()

        Dim strSQL As String = ""

        Dim db As Database = New SqlDatabase(strConnect)

        Dim oData As SqlClient.SqlDataReader


        ' Each branch tags its table with a fixed type code: 1, 4, 8 or 99. UNION drops duplicate
        ' rows, so several matches in one table still give a single row for that code.
        strSQL = "SELECT 1 As RecordTypeID " & _
                "FROM tbl_Calls " & _
                "WHERE CallID = @RecordID " & _
                "UNION " & _
                "SELECT 4 As RecordTypeID " & _
                "FROM tbl_Problems " & _
                "WHERE ProblemID = @RecordID " & _
                "UNION " & _
                "SELECT 8 As RecordTypeID " & _
                "FROM tbl_ChangeRequests " & _
                "WHERE ChangeRequestID = @RecordID " & _
                "UNION " & _
                "SELECT 99 As RecordTypeID " & _
                "FROM tbl_Actions " & _
                "WHERE TaskID = @RecordID"

        Dim oCommand As DbCommand = db.GetSqlStringCommand(strSQL)
        ' The one named parameter is shared by all four branches of the query.
        db.AddInParameter(oCommand, "@RecordID", DbType.String, Me.hdnRecordID.Value)

        oData = CType(db.ExecuteReader(oCommand), SqlClient.SqlDataReader)
        Try

            While oData.Read()
                intRecordCount += 1
                Me.lblRecordNo.Text = Me.hdnRecordID.Value
                ' When several tables match, this hidden field keeps the code of the last row
                ' read.
                Me.hdnRecordTypeID.Value = CInt(oData("RecordTypeID")).ToString
                Select Case CInt(oData("RecordTypeID"))

                    Case 1
                        Me.ltrGotoCall.Visible = True
                        ' Each matched kind shows its own literal, whose click passes the id and
                        ' the type code to the client-side cmdGotoRecord; the link text comes from
                        ' SysLabels.
                        Me.ltrGotoCall.Text = "<span class=""bold1"" onclick=""cmdGotoRecord(" & hdnRecordID.Value & ", 1);"">Goto " & CStr(oGlobalSettings.SysLabels.Item("SysLabel1")) & "<br /><br /></span>"

                    Case 4
                        Me.ltrGotoProblem.Visible = True
                        Me.ltrGotoProblem.Text = "<span class=""bold1"" onclick=""cmdGotoRecord(" & hdnRecordID.Value & ", 4);"">Goto " & CStr(oGlobalSettings.SysLabels.Item("SysLabel33")) & "<br /><br /></span>"

                    Case 8
                        Me.ltrGotoRFC.Visible = True
                        Me.ltrGotoRFC.Text = "<span class=""bold1"" onclick=""cmdGotoRecord(" & hdnRecordID.Value & ", 8);"">Goto " & CStr(oGlobalSettings.SysLabels.Item("SysLabel41")) & "<br /><br /></span>"


                    Case 99
                        Me.ltrGotoTask.Visible = True
                        ' Task links use fixed text rather than a system label.
                        Me.ltrGotoTask.Text = "<span class=""bold1"" onclick=""cmdGotoRecord(" & hdnRecordID.Value & ", 99);"">Goto Task<br /><br /></span>"
                End Select

            End While
        Finally
            ' The reader is closed even if converting a row's value throws.
            oData.Close()
        End Try

    End Sub

End Class
