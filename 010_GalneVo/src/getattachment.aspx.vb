' Reads the record type, actioncount and seqnum from the query string, then picks the matching
' audit and attachment tables. The audit row for that ActionCount gives the owning call or change
' request, which must pass the ownership check before the attachment row is read. The file bytes
' are then written out as a download and the response is ended. Every failed check ends the page
' through Server.Transfer, so later steps run only after the earlier ones pass.
Imports System.Configuration
Imports AlreRen.belroLor.Library

''' <summary>
''' Sends one attachment of a call's history (recordtypeid 1, tbl_CallAuditAttach) or of a change
''' request's history (recordtypeid 8, tbl_ChangeRequestAuditAttach), picked by actioncount and
''' seqnum, to the logged-on client. A call must be the client's own (requestor, or secondary
''' requestor where AllowSecondaryRequestor is 1), a change request one CheckChangeRequest allows;
''' anything else goes to denied.aspx.
''' </summary>
Public Class getattachment
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Read when the page is constructed; Page_Load passes it on to oClientSecurityCheck before its
    ''' first query.
    ''' </summary>
    Dim strConnect As String = ConfigurationManager.ConnectionStrings("DSN").ConnectionString
    Dim oClientSecurityCheck As New ClientSecurityCheck

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim intRecordTypeID As Integer = RecordTypeEnum.Call
        Dim intActionCount As Integer = 0
        Dim intSeqNum As Integer = 0
        Dim strEmail As String
        Dim strAliasEmail As String
        Dim blnAllowed As Boolean = False

        ' Server.Transfer ends this page's execution, so the casts below only run once the session
        ' holds a ClientDetails.
        If Not oClientSecurityCheck.RunCheck Then Server.Transfer("logon1.aspx")
        strEmail = CType(Session("SYSTEM_USER"), ClientDetails).Email
        strAliasEmail = CType(Session("SYSTEM_USER"), ClientDetails).AliasEmail
        oClientSecurityCheck.ConnectionString = strConnect

        ' A missing or non-numeric value keeps its default: record type Call, actioncount 0 and
        ' seqnum 0.
        If IsNumeric(Request.QueryString("recordtypeid")) Then intRecordTypeID = CInt(Request.QueryString("recordtypeid"))
        If IsNumeric(Request.QueryString("actioncount")) Then intActionCount = CInt(Request.QueryString("actioncount"))
        If IsNumeric(Request.QueryString("seqnum")) Then intSeqNum = CInt(Request.QueryString("seqnum"))

        ' The table and key names only ever come from these literals, never from the query string,
        ' before they are joined into the SQL at 344 and 359.
        Dim strAudit As String = "tbl_CallAudit"
        Dim strAttach As String = "tbl_CallAuditAttach"
        Dim strKey As String = "CallID"
        If intRecordTypeID = RecordTypeEnum.ChangeRequest Then
            strAudit = "tbl_ChangeRequestAudit"
            strAttach = "tbl_ChangeRequestAuditAttach"
            strKey = "ChangeRequestID"
        ElseIf intRecordTypeID <> RecordTypeEnum.Call Then
            Server.Transfer("denied.aspx")
        End If

        Using cn As New SqlConnection(strConnect)
            cn.Open()
            Dim intRecordID As Integer = 0
            ' ExecuteScalar takes the key of the first matching audit row; no row or a NULL key
            ' leaves intRecordID at 0, which is then refused.
            Using cmd As New SqlCommand("SELECT " & strKey & " FROM " & strAudit & " WHERE ActionCount = @ActionCount", cn)
                cmd.Parameters.Add("@ActionCount", SqlDbType.Int).Value = intActionCount
                Dim objID As Object = cmd.ExecuteScalar()
                If objID IsNot Nothing AndAlso Not IsDBNull(objID) Then intRecordID = CInt(objID)
            End Using

            If intRecordID <> 0 Then
                If intRecordTypeID = RecordTypeEnum.ChangeRequest Then
                    blnAllowed = oClientSecurityCheck.CheckChangeRequest(intRecordID, strEmail, strAliasEmail)
                Else
                    blnAllowed = IsOwnCall(cn, intRecordID, strEmail, strAliasEmail)
                End If
            End If
            If Not blnAllowed Then Server.Transfer("denied.aspx")

            Using cmd As New SqlCommand("SELECT FileName, FileObject FROM " & strAttach & " WHERE ActionCount = @ActionCount AND SeqNum = @SeqNum", cn)
                cmd.Parameters.Add("@ActionCount", SqlDbType.Int).Value = intActionCount
                cmd.Parameters.Add("@SeqNum", SqlDbType.Int).Value = intSeqNum
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    ' A missing attachment row or a NULL FileObject gives 404, and Response.End
                    ' stops the page before any download headers are written.
                    If Not dr.Read() OrElse IsDBNull(dr("FileObject")) Then
                        Response.StatusCode = 404
                        Response.End()
                    End If
                    ' GetFileName keeps only the last path part, so a stored "C:\docs\a.pdf" is
                    ' sent as "a.pdf".
                    Dim strFileName As String = System.IO.Path.GetFileName("" & dr("FileName").ToString())
                    Response.Clear()
                    Response.ContentType = MimeMapping.GetMimeMapping(strFileName)
                    ' Double quotes are removed so the name cannot close the quoted filename value
                    ' early.
                    Response.AddHeader("Content-Disposition", "attachment;filename=""" & strFileName.Replace("""", "") & """")
                    Response.BinaryWrite(CType(dr("FileObject"), Byte()))
                End Using
            End Using
        End Using
        Response.End()
    End Sub

    ''' <summary>True when the client's e-mail or alias is the call's requestor (or secondary requestor, if allowed).</summary>
    Private Function IsOwnCall(ByVal cn As SqlConnection, ByVal intCallID As Integer, ByVal strEmail As String, ByVal strAliasEmail As String) As Boolean
        ' Only the exact string "1" turns on the secondary requestor.
        Dim blnSecondary As Boolean = (ConfigurationManager.AppSettings("AllowSecondaryRequestor") = "1")
        Using cmd As New SqlCommand("SELECT Email, ReqEmail FROM tbl_Calls WHERE CallID = @CallID", cn)
            cmd.Parameters.Add("@CallID", SqlDbType.Int).Value = intCallID
            Using dr As SqlDataReader = cmd.ExecuteReader()
                If Not dr.Read() Then Return False
                ' With secondary requestors off, the second entry is "", which the test below
                ' skips, so an empty owner never matches.
                For Each strOwner As String In New String() {"" & dr("Email").ToString(), If(blnSecondary, "" & dr("ReqEmail").ToString(), "")}
                    strOwner = Trim(strOwner).ToUpper()
                    If strOwner <> "" AndAlso (strOwner = Trim(strEmail).ToUpper() OrElse strOwner = Trim(strAliasEmail).ToUpper()) Then Return True
                Next
            End Using
        End Using
        Return False
    End Function

End Class
