' Serves type-ahead lookups of contacts from a CRM database as XML. GetContacts picks one fixed
' SQL statement by search mode and by the CRM module set in GlobalSettings. It binds the caller's
' text as a prefix pattern and runs the statement against the CRM connection string. Each query
' returns at most 50 rows, each holding an ID column and one display column named Contact, sorted
' by the searched field. The result set is turned straight into an XmlDocument.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports Microsoft.Practices
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Xml

<System.Web.Services.WebService(Namespace:="http://alreren.com/webservices/")> _
Public Class type_ahead_contacts
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Created with each service instance; GetContacts reads the CRM connection string and the CRM
    ''' module number from it on every call.
    ''' </summary>
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings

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


    ''' <summary>
    ''' intMode picks the field the filter is matched against: 1 company or OrgName, 2 KnownAs, 3
    ''' Surname or LastName, 4 the e-mail column. Module 1 reads tbl_Contacts keyed by RecNum, and
    ''' module 2 reads vew_VCRMCompanyAndContactDetails keyed by ContactID.
    ''' </summary>
    <WebMethod()> Public Function GetContacts(ByVal strFilter As String, ByVal intMode As Integer) As XmlDocument
        Dim objXMLDoc As New XmlDocument
        Dim strXML As String = String.Empty
        Dim strSummaryQuery As String = String.Empty
        Dim strDSN As String = oGlobalSettings.CRMDSN
        Dim intCRMModule As Integer = oGlobalSettings.CRMModule

        Select Case intMode
            Case 1
                Select Case intCRMModule
                    ' Modules 3 and 4 match these cases but set no query, so strSummaryQuery stays
                    ' empty for them, as it does for any mode outside 1 to 4.
                    Case 3 ' TrackerPlus
                    Case 4 ' ContactsPlus
                    Case 1 ' VelveRex
                        ' The company comes first and the person goes in brackets: Company X,
                        ' KnownAs A and Surname B give "X (A B)".
                        strSummaryQuery = "SELECT TOP 50 tbl_Contacts.RecNum, tbl_Contacts.Company + ' (' + tbl_Contacts.KnownAs + ' ' + tbl_Contacts.Surname + ')' AS Contact" & _
                                " FROM tbl_Contacts" & _
                                " WHERE tbl_Contacts.Company LIKE @Filter" & _
                                " ORDER BY Company, KnownAs, Surname"
                    Case 2 ' VersaTRAX
                        strSummaryQuery = "SELECT TOP 50 vew_VCRMCompanyAndContactDetails.ContactID, vew_VCRMCompanyAndContactDetails.OrgName + ' (' + vew_VCRMCompanyAndContactDetails.KnownAs + ' ' + vew_VCRMCompanyAndContactDetails.LastName + ')' AS Contact" & _
                                " FROM vew_VCRMCompanyAndContactDetails" & _
                                " WHERE vew_VCRMCompanyAndContactDetails.OrgName LIKE @Filter" & _
                                " ORDER BY OrgName, KnownAs, LastName"
                End Select
            Case 2
                Select Case intCRMModule
                    Case 3 ' TrackerPlus
                    Case 4 ' ContactsPlus
                    Case 1 ' VelveRex
                        ' Same columns as mode 1, but the name leads and the company moves into
                        ' the brackets, which matches the KnownAs sort.
                        strSummaryQuery = "SELECT TOP 50 tbl_Contacts.RecNum, tbl_Contacts.KnownAs + ' ' + tbl_Contacts.Surname + ' (' + tbl_Contacts.Company + ')' AS Contact" & _
                                " FROM tbl_Contacts" & _
                                " WHERE tbl_Contacts.KnownAs LIKE @Filter" & _
                                " ORDER BY KnownAs, Surname, Company"
                    Case 2 ' VersaTRAX
                        strSummaryQuery = "SELECT TOP 50 vew_VCRMCompanyAndContactDetails.ContactID, vew_VCRMCompanyAndContactDetails.KnownAs + ' ' + vew_VCRMCompanyAndContactDetails.LastName + ' (' + vew_VCRMCompanyAndContactDetails.OrgName + ')' AS Contact" & _
                                " FROM vew_VCRMCompanyAndContactDetails" & _
                                " WHERE vew_VCRMCompanyAndContactDetails.KnownAs LIKE @Filter" & _
                                " ORDER BY KnownAs, LastName, OrgName"
                End Select
            Case 3
                Select Case intCRMModule
                    Case 3 ' TrackerPlus
                    Case 4 ' ContactsPlus
                    Case 1 ' VelveRex
                        ' Surname leads both the display text and the sort order.
                        strSummaryQuery = "SELECT TOP 50 tbl_Contacts.RecNum, tbl_Contacts.Surname + ' ' + tbl_Contacts.KnownAs + ' (' + tbl_Contacts.Company + ')' AS Contact" & _
                                " FROM tbl_Contacts" & _
                                " WHERE tbl_Contacts.Surname LIKE @Filter" & _
                                " ORDER BY Surname, KnownAs, Company"
                    Case 2 ' VersaTRAX
                        strSummaryQuery = "SELECT TOP 50 vew_VCRMCompanyAndContactDetails.ContactID, vew_VCRMCompanyAndContactDetails.LastName + ' ' + vew_VCRMCompanyAndContactDetails.KnownAs + ' (' + vew_VCRMCompanyAndContactDetails.OrgName + ')' AS Contact" & _
                                " FROM vew_VCRMCompanyAndContactDetails" & _
                                " WHERE vew_VCRMCompanyAndContactDetails.LastName LIKE @Filter" & _
                                " ORDER BY LastName, KnownAs, OrgName"
                End Select
            Case 4
                Select Case intCRMModule
                    Case 3 ' TrackerPlus
                    Case 4 ' ContactsPlus
                    Case 1 ' VelveRex
                        ' E-mail mode returns the address alone as Contact, with no name or
                        ' company.
                        strSummaryQuery = "SELECT TOP 50 tbl_Contacts.RecNum, tbl_Contacts.BEmail AS Contact" & _
                                " FROM tbl_Contacts" & _
                                " WHERE tbl_Contacts.BEmail LIKE @Filter" & _
                                " ORDER BY BEmail"
                    Case 2 ' VersaTRAX
                        strSummaryQuery = "SELECT TOP 50 vew_VCRMCompanyAndContactDetails.ContactID, vew_VCRMCompanyAndContactDetails.EmailAddress1 AS Contact" & _
                                " FROM vew_VCRMCompanyAndContactDetails" & _
                                " WHERE vew_VCRMCompanyAndContactDetails.EmailAddress1 LIKE @Filter" & _
                                " ORDER BY EmailAddress1"
                End Select
        End Select

        Dim mySQLDB As New SqlDatabase(strDSN)
        Dim dstResults As New DataSet
        Dim objCommand As Common.DbCommand = mySQLDB.GetSqlStringCommand(strSummaryQuery)
        ' Only a trailing % is added, so matching is by prefix: "Sm" becomes "Sm%" and finds Smith
        ' but not Osmond. Any % or _ the caller types still acts as a LIKE wildcard.
        mySQLDB.AddInParameter(objCommand, "@Filter", SqlDbType.NVarChar, strFilter & "%")
        dstResults = mySQLDB.ExecuteDataSet(objCommand)
        ' The DataSet name becomes the root element of the XML from GetXml, so callers get
        ' ContactData as the document element, with one child element per returned row.
        dstResults.DataSetName = "ContactData"
        strXML = dstResults.GetXml
        objXMLDoc.LoadXml(strXML)
        Return objXMLDoc
    End Function

End Class
