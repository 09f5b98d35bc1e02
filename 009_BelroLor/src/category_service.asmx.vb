Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Web.Security


<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
Public Class category_service
    Inherits System.Web.Services.WebService

    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <WebMethod()> _
    Public Function GetSecondaryCategories(intPrimaryCategoryID As Integer, intParentTypeID As Integer) As XmlDocument
        Dim xmlDoc As New XmlDocument
        Dim strXML As String = "<NewDataSet><NotFound/></NewDataSet>"

        If intParentTypeID = NameType.Organization Then
            strSQL = "Select tbl_VCRMOrganizationSecondaryCategory.SecondaryCategoryID, tbl_VCRMOrganizationSecondaryCategory.SecondaryCategory " &
                     "From tbl_VCRMOrganizationSecondaryCategory " &
                     "INNER JOIN tbl_VCRMCategorySets ON tbl_VCRMCategorySets.SecondaryCategoryID = tbl_VCRMOrganizationSecondaryCategory.SecondaryCategoryID " &
                     " Where PrimaryCategoryID = " & intPrimaryCategoryID.ToString & " And ParentTypeID = 1 Order By SecondaryCategory"
        Else
            strSQL = "Select tbl_VCRMContactSecondaryCategory.SecondaryCategoryID, tbl_VCRMContactSecondaryCategory.SecondaryCategory " &
                     "From tbl_VCRMContactSecondaryCategory " &
                     "INNER JOIN tbl_VCRMCategorySets ON tbl_VCRMCategorySets.SecondaryCategoryID = tbl_VCRMContactSecondaryCategory.SecondaryCategoryID " &
                     " Where PrimaryCategoryID = " & intPrimaryCategoryID.ToString & " And ParentTypeID = 2 Order By SecondaryCategory"
        End If

        'Get the dataset with all of the fields.
        Dim oSQLDB As Database = New SqlDatabase(strConnect)
        Dim dsInfo As DataSet
        dsInfo = oSQLDB.ExecuteDataSet(CommandType.Text, strSQL)

        If dsInfo.Tables(0).Rows.Count > 0 Then strXML = dsInfo.GetXml()
        xmlDoc.LoadXml(strXML)
        Return xmlDoc
    End Function

End Class
