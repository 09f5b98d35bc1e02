' Looks up venues by name prefix, exact name or ID, and returns each result as the DataSet's own
' XML: a NewDataSet root with one Table element per row holding AddressID, VenueID and VenueName1.
' When nothing matches, the root instead holds a single NotFound element, so callers check for
' that element. Every query inner-joins venues to tbl_VCRMAddresses on the venue ID. A venue with
' no address row is therefore never returned, and a venue with several address rows appears once
' per address.
Imports System.Xml
Imports System.Web.Services
Imports System.ComponentModel
Imports System.Web.Mail
Imports System.Web.UI
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> Public Class venue_service
    Inherits System.Web.Services.WebService

    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings() 'Settings from Web.config
    Private intSearchSize As Integer = oGlobalSettings.SearchPageSize
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    ''' <summary>
    ''' Matches names that start with the given text in either VenueName1 or VenueName2, keeping
    ''' only address rows with ParentTypeID 3. No TOP clause is applied, so all matching rows come
    ''' back.
    ''' </summary>
    <WebMethod()> Public Function GetVenueByName(ByVal VenueName As String) As Xml.XmlDocument
        Dim oXML As New XmlDocument
        Dim strXml As String = "<NewDataSet><NotFound /></NewDataSet>"
        Dim rsXML As DataSet
        Dim oDB As New SqlDatabase(strConnect)

        Dim oCmd As System.Data.Common.DbCommand

        strSQL = "Select AddressID, VenueID, VenueName1 From tbl_VCRMVenue INNER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMVenue.VenueID " & _
                "Where ParentTypeID = 3 And (VenueName1 LIKE @VenueName + '%' OR  VenueName2 LIKE @VenueName + '%')"
        oCmd = oDB.GetSqlStringCommand(strSQL)
        ' A Nothing name is bound as an empty string, and an empty prefix turns the LIKE into a
        ' match on every non-null name.
        oDB.AddInParameter(oCmd, "VenueName", SqlDbType.NVarChar, If(VenueName, String.Empty))
        rsXML = oDB.ExecuteDataSet(oCmd)
        If rsXML.Tables(0).Rows.Count > 0 Then
            strXml = rsXML.GetXml
        End If
        oXML.LoadXml(strXml)

        Return oXML
    End Function

    ''' <summary>
    ''' Same join and ParentTypeID 3 filter as GetVenueByName, but each name column must equal the
    ''' argument exactly rather than start with it.
    ''' </summary>
    <WebMethod()> Public Function GetExactVenueByName(ByVal VenueName As String) As Xml.XmlDocument
        Dim oXML As New XmlDocument
        Dim strXml As String = "<NewDataSet><NotFound /></NewDataSet>"
        Dim rsXML As DataSet
        Dim oDB As New SqlDatabase(strConnect)

        Dim oCmd As System.Data.Common.DbCommand

        strSQL = "Select AddressID, VenueID, VenueName1 From tbl_VCRMVenue INNER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMVenue.VenueID " & _
                "Where ParentTypeID = 3 And (VenueName1 = @VenueName OR  VenueName2 = @VenueName)"
        oCmd = oDB.GetSqlStringCommand(strSQL)
        oDB.AddInParameter(oCmd, "VenueName", SqlDbType.NVarChar, If(VenueName, String.Empty))
        rsXML = oDB.ExecuteDataSet(oCmd)
        If rsXML.Tables(0).Rows.Count > 0 Then
            strXml = rsXML.GetXml
        End If
        oXML.LoadXml(strXml)

        Return oXML
    End Function

    ''' <summary>
    ''' Looks up by VenueID alone, with no ParentTypeID filter, so every address row joined to that
    ''' venue is returned.
    ''' </summary>
    <WebMethod()> Public Function GetVenueNameByID(ByVal VenueID As String) As Xml.XmlDocument
        Dim oXML As New XmlDocument
        Dim rsXML As DataSet
        Dim strXml As String = "<NewDataSet><NotFound /></NewDataSet>"
        Dim oDB As New SqlDatabase(strConnect)
        Dim oCmd As System.Data.Common.DbCommand

        strSQL = "Select AddressID, VenueID, VenueName1 From tbl_VCRMVenue INNER JOIN tbl_VCRMAddresses ON tbl_VCRMAddresses.ParentID = tbl_VCRMVenue.VenueID " & _
                "Where VenueID = @VenueID"
        oCmd = oDB.GetSqlStringCommand(strSQL)
        ' The ID is bound as NVarChar, so SQL Server converts it for comparison with the VenueID
        ' column.
        oDB.AddInParameter(oCmd, "VenueID", SqlDbType.NVarChar, If(VenueID, String.Empty))
        rsXML = oDB.ExecuteDataSet(oCmd)
        If rsXML.Tables(0).Rows.Count > 0 Then
            strXml = rsXML.GetXml
        End If
        oXML.LoadXml(strXml)

        Return oXML
    End Function
End Class
