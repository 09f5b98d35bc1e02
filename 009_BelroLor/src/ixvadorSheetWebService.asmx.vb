' Exposes four SOAP web methods, also callable from script through ScriptService, that load and
' save sheet XML and sheet template XML by passing each request to the library's
' ixvadorSheetXMLHelperMethods. Each method first copies the connection string from its
' GlobalSettings instance into the helper's ConnectionString, which is reached through the class
' name, then calls the matching OWC method and returns its string. Load failures surface as SOAP
' server faults, while save failures come back as an ordinary return string with a fixed message.
Imports System.Web.Services
Imports System.Web.Services.Protocols

<System.Web.Script.Services.ScriptService()> _
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
Public Class ixvadorSheetWebService
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Supplies the connection string that every web method hands to the helper before calling it.
    ''' </summary>
    Private oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings


    <WebMethod()>
    Public Function GetSheetXML(ByVal RecordID As Integer,
                      ByVal RecordTypeID As Integer,
                      ByVal OrganizationID As String,
                      ByVal ContactID As String,
                      ByVal SheetID As Integer,
                      ByVal InstanceID As Integer) As String
        Dim strResult As String = String.Empty

        ' Assigned before each helper call; because the member is reached through the class name,
        ' the value is shared rather than held per request.
        AlreRen.belroLor.Library.ixvadorSheetXMLHelperMethods.ConnectionString = oGlobalSettings.ConnectionString

        Try
            strResult = AlreRen.belroLor.Library.ixvadorSheetXMLHelperMethods.OWCGetSheetXML(RecordID, RecordTypeID, OrganizationID, ContactID, SheetID, InstanceID)
        Catch ex As Exception
            ' The caught exception is discarded; the client sees only this fixed text with a
            ' server fault code.
            Throw New SoapException("Unable to load the sheet.", SoapException.ServerFaultCode)
        End Try

        Return strResult
    End Function

    <WebMethod()>
    Public Function SaveSheetXML(ByVal UserID As Integer,
                      ByVal RecordID As Integer,
                      ByVal RecordTypeID As Integer,
                      ByVal OrganizationID As String,
                      ByVal ContactID As String,
                      ByVal SheetID As Integer,
                      ByVal InstanceID As Integer,
                      ByVal SheetName As String,
                      ByVal XMLData As String) As String

        Dim strResult As String = String.Empty

        AlreRen.belroLor.Library.ixvadorSheetXMLHelperMethods.ConnectionString = oGlobalSettings.ConnectionString

        Try
            strResult = AlreRen.belroLor.Library.ixvadorSheetXMLHelperMethods.OWCSaveSheetXML(UserID, RecordID, RecordTypeID, OrganizationID, ContactID, SheetID, InstanceID, SheetName, XMLData)
        Catch ex As Exception
            ' Unlike the load methods, a failed save returns this text as a normal result, so
            ' callers can only tell it apart by comparing the string.
            Return "Unable to save the sheet."
        End Try

        Return strResult
    End Function


    <WebMethod()>
    Public Function GetSheetTemplateXML(ByVal SheetTemplateID As Integer) As String
        Dim strResult As String = String.Empty

        AlreRen.belroLor.Library.ixvadorSheetXMLHelperMethods.ConnectionString = oGlobalSettings.ConnectionString

        Try
            strResult = AlreRen.belroLor.Library.ixvadorSheetXMLHelperMethods.OWCGetSheetTemplateXML(SheetTemplateID)
        Catch ex As Exception
            ' As in GetSheetXML, any helper failure becomes a SOAP server fault with fixed text.
            Throw New SoapException("Unable to load the sheet template.", SoapException.ServerFaultCode)
        End Try

        Return strResult
    End Function


    <WebMethod()>
    Public Function SaveSheetTemplateXML(ByVal SheetTemplateID As Integer,
                                         ByVal UserID As Integer,
                                         ByVal SheetTemplateName As String,
                                         ByVal XMLData As String) As String

        Dim strResult As String = String.Empty

        AlreRen.belroLor.Library.ixvadorSheetXMLHelperMethods.ConnectionString = oGlobalSettings.ConnectionString

        Try
            strResult = AlreRen.belroLor.Library.ixvadorSheetXMLHelperMethods.OWCSaveSheetTemplateXML(SheetTemplateID, UserID, SheetTemplateName, XMLData)
        Catch ex As Exception
            ' A failed template save is reported as a return value, matching SaveSheetXML.
            Return "Unable to save the sheet template."
        End Try

        Return strResult
    End Function

End Class
