' Shows the attachments stored for one record in a grid and deletes one of them when the page
' posts back. On the first request, RecordID from the query string goes into the hidden field
' hdnRecordID, and every query after that reads the ID from this field. On a postback,
' DeleteAttachment runs first, and only then is the grid rebuilt by Show_Contract_Attachments, so
' a deleted row is gone from the list that comes back. As each grid row binds, its date is
' formatted and its link is built to the view page.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web.UI.WebControls

Public Class ContractDocumentList
    Inherits System.Web.UI.Page
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' The field initialiser reads the connection string when the page object is built, before
    ''' Page_Load gives it to the security check and to every query.
    ''' </summary>
    Private strConnect As String = oGlobalSettings.CRMDSN
    Private strSQL As String
    Private objSecurityCheck As New SecurityCheck

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        objSecurityCheck.ConnectionString = strConnect


        ' Response.Redirect(url) ends the response by default, so a failed check stops the code
        ' below from running.
        If Not objSecurityCheck.RunCheck() Then
            objSecurityCheck = Nothing
            Response.Redirect("crm_denied.aspx?errorid=1001")
        End If

        If Not Page.IsPostBack Then
            ' The query string is read only on the first request, and the hidden field then
            ' carries the ID across postbacks.
            If IsNumeric(Request.QueryString.Get("RecordID")) Then
                hdnRecordID.Value = Request.QueryString.Get("RecordID")
            End If
        Else
            ' Every postback is handled as a possible delete, and the delete happens only when
            ' hdnSeqNum holds a number.
            Call DeleteAttachment()

        End If

        Call Show_Contract_Attachments()

        objSecurityCheck = Nothing
    End Sub
    Public Sub DeleteAttachment()

        If IsNumeric(hdnSeqNum.Value) Then

            ' Both keys are needed, so only the one attachment with this sequence number is
            ' removed from the record.
            strSQL = "DELETE FROM tbl_VCRMAttachments WHERE RecordID = @RecordID AND SeqNum = @SeqNum"


            Dim db As SqlDatabase
            Dim dbComm As System.Data.Common.DbCommand

            db = New SqlDatabase(strConnect)
            dbComm = db.GetSqlStringCommand(strSQL)

            db.AddInParameter(dbComm, "RecordID", SqlDbType.Int, hdnRecordID.Value)
            db.AddInParameter(dbComm, "SeqNum", SqlDbType.Int, hdnSeqNum.Value)

            db.ExecuteNonQuery(dbComm)

            db = Nothing

        End If

    End Sub
    Public Sub Show_Contract_Attachments()

        ' The inner join leaves out attachments whose CreatedBy matches no user, and UploadedBy is
        ' built as first name, a space, then last name.
        strSQL = "SELECT RecordID, SeqNum, DateEntered, FileName, FileSize, FirstName + ' ' + LastName As UploadedBy" & _
            " FROM tbl_VCRMAttachments" & _
            " INNER JOIN tbl_Users ON tbl_Users.UserID = tbl_VCRMAttachments.CreatedBy" & _
            " WHERE RecordID = @RecordID"

        Dim db As SqlDatabase
        Dim ds As New DataSet
        Dim dbComm As System.Data.Common.DbCommand

        db = New SqlDatabase(strConnect)
        dbComm = db.GetSqlStringCommand(strSQL)
        db.AddInParameter(dbComm, "RecordID", SqlDbType.Int, hdnRecordID.Value)

        ds = db.ExecuteDataSet(dbComm)

        gvDocuments.DataSource = ds.Tables(0).DefaultView
        gvDocuments.DataBind()

        db = Nothing

    End Sub
    Public Sub Bound_Documents(ByVal objSender As Object, ByVal objArgs As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvDocuments.RowDataBound

        If objArgs.Row.RowType = DataControlRowType.DataRow Or objArgs.Row.RowType = DataControlRowType.Separator Then

            Dim rowView As System.Data.DataRowView = CType(objArgs.Row.DataItem, System.Data.DataRowView)

            Dim hypAttach As System.Web.UI.HtmlControls.HtmlAnchor = CType(objArgs.Row.FindControl("hypAttach"), System.Web.UI.HtmlControls.HtmlAnchor)
            Dim lblDateEntered As Label = CType(objArgs.Row.FindControl("lblDateEntered"), Label)

            Dim cDateTools As New AlreRen.belroLor.Library.CRMDateFormatTools

            ' When DateEntered is null, the label keeps the text from its template.
            If IsDBNull(rowView("DateEntered")) = False Then
                lblDateEntered.Text = cDateTools.DisplayFormat(CDate(rowView("DateEntered")))
            End If

            ' For RecordID 42 and SeqNum 3 this gives
            ' "ContractDocumentView.aspx?RecordID=42&SeqNum=3".
            hypAttach.HRef = "ContractDocumentView.aspx?RecordID=" & rowView("RecordID").ToString & "&SeqNum=" & CStr(rowView("SeqNum"))

        End If

    End Sub
End Class
