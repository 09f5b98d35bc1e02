' Returns a call-update template's stored settings as XML. When a target record is given, it also
' copies the template's file attachments onto that record. UpdateTemplate loads the template
' through CallUpdateTemplateDetails and writes its fields into an UpdateTemplate/TemplateData
' document. It then lists tbl_TemplateAttachments rows and runs sp_CopyAttachment once for each
' usable row. The site ID from GlobalSettings is held in a field between those steps and turned
' into a replication bit for each copy.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports Microsoft.Practices
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Xml
Imports AlreRen.belroLor.Library

<System.Web.Services.WebService(Namespace:="http://alreren.com/webservices/")> _
Public Class updatetemplate
    Inherits System.Web.Services.WebService
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    ''' <summary>
    ''' Set from GlobalSettings at the start of UpdateTemplate and read later in the same call to
    ''' build each copy's replication value.
    ''' </summary>
    Private intSiteID As Integer = 0

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    <WebMethod()> Public Function UpdateTemplate(ByVal intTemplateID As Integer, ByVal intRecordID As Integer, ByVal intRecordTypeID As Integer, ByVal strUpdateGUID As String) As XmlDocument
        Dim oTemplate As New CallUpdateTemplateDetails
        Dim xmlResults As New XmlDocument
        Dim strXML As String = String.Empty
        Dim intCommentsToSolution As Integer = 0
        Dim intClosedConfirmation As Integer = 0
        Dim intClosureTypeID As Integer = 0

        intSiteID = oGlobalSettings.SiteID

        oTemplate.ConnectionString = oGlobalSettings.ConnectionString
        oTemplate.TemplateID = intTemplateID

        ' Called after ConnectionString and TemplateID are assigned; every field written into the
        ' XML below is read from oTemplate after this call.
        oTemplate.GetCallUpdateTemplateDetails()

        ' The value is compared with -1, which is how Visual Basic stores True. Only -1 becomes 1;
        ' any other value, including 1, becomes 0.
        If oTemplate.CommentsToSolution = -1 Then intCommentsToSolution = 1 Else intCommentsToSolution = 0
        ' Tested as a Boolean and written out as 1 or 0.
        If oTemplate.ClosedConfirmation Then intClosedConfirmation = 1 Else intClosedConfirmation = 0
        intClosureTypeID = oTemplate.ClosureTypeID

        ' Text fields go through XMLSafe and numbers through ToString, but Body stays raw inside a
        ' CDATA section. A "]]>" in it would close that section early, so it is split across two
        ' sections: "a]]>b" is written as <![CDATA[a]]]]><![CDATA[>b]]>, which reads back as
        ' a]]>b.
        strXML = "<TemplateData>" & _
                                                    "<TemplateName>" & XMLSafe(oTemplate.TemplateName) & "</TemplateName>" & _
                                                    "<UpdateTypeID>" & oTemplate.UpdateTypeID.ToString & "</UpdateTypeID>" & _
                                                    "<CallStatusID>" & oTemplate.CallStatusID.ToString & "</CallStatusID>" & _
                                                    "<MailTo>" & XMLSafe(oTemplate.MailTo) & "</MailTo>" & _
                                                    "<MailCc>" & XMLSafe(oTemplate.MailCc) & "</MailCc>" & _
                                                    "<MailBcc>" & XMLSafe(oTemplate.MailBcc) & "</MailBcc>" & _
                                                    "<Subject>" & XMLSafe(oTemplate.Subject) & "</Subject>" & _
                                                    "<Body><![CDATA[" & Replace(oTemplate.Body, "]]>", "]]]]><![CDATA[>") & "]]></Body>" & _
                                                    "<SignatureID>" & oTemplate.SignatureID.ToString & "</SignatureID>" & _
                                                    "<CommentsToSolution>" & intCommentsToSolution.ToString & "</CommentsToSolution>" & _
                                                    "<ClosedConfirmation>" & intClosedConfirmation.ToString & "</ClosedConfirmation>" & _
                                                    "<ClosureTypeID>" & intClosureTypeID.ToString & "</ClosureTypeID>" & _
                                                "</TemplateData>"

        strXML = "<UpdateTemplate>" & strXML & "</UpdateTemplate>"

        ' LoadXml throws an XmlException if the assembled string is not well formed, so the
        ' escaping above is what keeps template text from breaking this step.
        xmlResults.LoadXml(strXML)

        ' A record ID of 0 means there is no target, so the template XML is returned without
        ' touching attachments.
        If intRecordID <> 0 Then

            ' File Attachments
            Dim intCounter As Integer = 0
            Dim intActionCount As Integer = 0
            Dim intSeqNum As Integer = 0
            Dim intTargetActionCount As Integer = 0
            Dim oTools As New AlreRen.belroLor.Library.SystemTools

            oTools.ConnectionString = oGlobalSettings.ConnectionString

            Dim oData As New SqlDatabase(oGlobalSettings.ConnectionString)
            Dim strSQL As String = String.Empty
            ' Only integers are joined into this SQL. The 13 here is the same value passed below
            ' as SourceRecordTypeID, so each copy refers to a row this query listed. Rows come in
            ' SeqNum order.
            strSQL = "SELECT ActionCount, SeqNum FROM tbl_TemplateAttachments WHERE TemplateID = " & intTemplateID.ToString & " AND TemplateTypeID = 13 ORDER BY SeqNum"
            Dim dstResults As New DataSet
            dstResults = oData.ExecuteDataSet(CommandType.Text, strSQL)

            For intCounter = 0 To dstResults.Tables(0).Rows.Count - 1
                If Not IsDBNull(dstResults.Tables(0).Rows(intCounter).Item("ActionCount")) Then
                    intActionCount = CInt(dstResults.Tables(0).Rows(intCounter).Item("ActionCount"))
                Else
                    intActionCount = 0
                End If
                If Not IsDBNull(dstResults.Tables(0).Rows(intCounter).Item("SeqNum")) Then
                    intSeqNum = CInt(dstResults.Tables(0).Rows(intCounter).Item("SeqNum"))
                Else
                    intSeqNum = 0
                End If
                ' A row is copied only when both ActionCount and SeqNum are non-zero after NULLs
                ' are read as 0.
                If intActionCount <> 0 And intSeqNum <> 0 Then
                    ' The target action count is fetched again for each copied row rather than
                    ' once before the loop.
                    intTargetActionCount = oTools.Get_TempAttachmentCount

                    Dim objCommand As Common.DbCommand = oData.GetStoredProcCommand("sp_CopyAttachment")

                    oData.AddInParameter(objCommand, "SourceRecordID", SqlDbType.Int, intTemplateID)
                    oData.AddInParameter(objCommand, "SourceRecordTypeID", SqlDbType.Int, 13)
                    oData.AddInParameter(objCommand, "SourceActionCount", SqlDbType.Int, intActionCount)
                    oData.AddInParameter(objCommand, "SourceSeqNum", SqlDbType.Int, intSeqNum)
                    oData.AddInParameter(objCommand, "TargetRecordID", SqlDbType.Int, intRecordID)
                    oData.AddInParameter(objCommand, "TargetRecordTypeID", SqlDbType.Int, intRecordTypeID)
                    oData.AddInParameter(objCommand, "TargetActionCount", SqlDbType.Int, intTargetActionCount)
                    oData.AddInParameter(objCommand, "TargetUpdateGUID", SqlDbType.NVarChar, strUpdateGUID)
                    ' The site ID becomes a single bit: site 0 gives 1, and site 3 gives 8. A site
                    ' ID of 31 or more exceeds the Integer range, and CInt then throws an
                    ' OverflowException.
                    oData.AddInParameter(objCommand, "TargetSysReplication", SqlDbType.Int, CInt(2 ^ intSiteID))
                    oData.AddOutParameter(objCommand, "RetVal", SqlDbType.Int, 4)

                    oData.ExecuteNonQuery(objCommand)

                    Dim intRetVal As Integer = CInt(oData.GetParameterValue(objCommand, "RetVal"))

                    ' Each copied row gets its own command, disposed before the next row.
                    objCommand.Dispose()
                    objCommand = Nothing

                End If
            Next

            dstResults.Dispose()
            dstResults = Nothing
            oData = Nothing
            oTools = Nothing

        End If

        ' The returned document holds only the template details; nothing about the attachment
        ' copies is added to it.
        Return xmlResults
    End Function

    Function Copy_Attachment(ByVal _strUpdateGUID As String, ByVal _intRecordID As Integer, ByVal _intRecordTypeID As Integer, ByVal intSourceActionCount As Integer, ByVal intTargetActionCount As Integer, ByVal intSeqNum As Integer) As Boolean
        Dim blnResult As Boolean = False
        Dim myData As New SqlDatabase(oGlobalSettings.ConnectionString)

        Return blnResult
    End Function

    ''' <summary>
    ''' Ampersands are replaced first so the entities made by the later steps are not escaped again.
    ''' In the other order, "&lt;" would end up as &amp;amp;lt;. For example, a&lt;b&amp;c becomes
    ''' a&amp;lt;b&amp;amp;c. Quotes are left alone, which is enough for element text.
    ''' </summary>
    Function XMLSafe(ByVal strTextData As String) As String
        'Returns the string in an XML-safe format
        strTextData = Replace(strTextData, "&", "&amp;")
        strTextData = Replace(strTextData, ">", "&gt;")
        strTextData = Replace(strTextData, "<", "&lt;")

        Return strTextData
    End Function

End Class
