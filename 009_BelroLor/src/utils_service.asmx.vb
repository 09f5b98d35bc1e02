' Holds small helper web methods: formatting a number as currency for the client, counting
' logged-in users, and checking a file's extension against a table of allowed types. Each database
' method opens its own SqlDatabase on the CRMDSN connection string and writes its query into the
' shared strSQL field. Option Compare Text makes VB string comparisons in this file
' case-insensitive.
Option Compare Text

Imports System.Xml
Imports System.Web.Services
Imports System.ComponentModel
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Text.RegularExpressions
Imports AlreRen.belroLor.Library
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql


<System.Web.Services.WebService(Namespace:="http://tempuri.org/VelveRex/utils_service")> Public Class utils_service
    Inherits System.Web.Services.WebService

    Dim oGlobalSettings As New AlreRen.belroLor.Library.GlobalSettings() 'Settings from Web.config
    Dim strConnect As String = oGlobalSettings.CRMDSN
    Dim strSQL As String = ""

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
    ''' Any text the pattern matches is removed, and the rest goes to CDbl, which throws if it is
    ''' not numeric. FormatCurrency then applies the server's current culture.
    ''' </summary>
    <WebMethod()> Function FormatCurrencyClient(ByVal inputString As String, ByVal inputField As String) As XmlDocument
        Dim regExp As New RegEx("^\[0-9]+(\.[0-9][0-9])")
        Dim strSearchString As String
        Dim strXml As String
        Dim oXML As New XmlDocument
        strSearchString = FormatCurrency(CDbl(regExp.Replace(inputString, String.Empty)))
        ' inputField is inserted into the XML unescaped, so a value containing "<" or "&" makes
        ' LoadXml throw.
        strXml = "<Currency><Value>" & strSearchString & "</Value><Field>" & inputField & "</Field></Currency>"
        oXML.LoadXml(strXml)
        Return oXML
    End Function

    ''' <summary>
    ''' Counts users whose LoggedIn flag is 1, the flag SystemLogout clears. It returns 0 when the
    ''' security check fails.
    ''' </summary>
    <WebMethod(EnableSession:=True)> Public Function CountActiveSessions() As Integer
        Dim timeoutTime As Integer
        timeoutTime = oGlobalSettings.Refresh1
        Dim numberOfActiveSessions As Integer = 0
        Dim rsXML As SqlClient.SqlDataReader
        Dim oDB As New SqlDatabase(strConnect)
        Dim oSecurity As New SecurityCheck()

        oSecurity.ConnectionString = strConnect

        'Check the users security
        Dim bolSecured As Boolean = oSecurity.RunCheck()

        'Get the number of logged in users
        If bolSecured Then
            strSQL = "SELECT Count(UserID) As NumUsers FROM tbl_Users WHERE LoggedIn = 1"
            rsXML = oDB.ExecuteReader(CommandType.Text, strSQL)
            If rsXML.Read Then
                numberOfActiveSessions = rsXML.Item("NumUsers")
            End If
            rsXML.Close()
            rsXML = Nothing
        End If

        oSecurity.Dispose()

        Return numberOfActiveSessions
    End Function

    <WebMethod(EnableSession:=True)> Public Function CheckValidFileType(ByVal Filename As String) As Boolean
        Dim validFile As Boolean = False
        Dim fileType As String = ""
        Dim rsXML As SqlClient.SqlDataReader
        Dim oDB As New SqlDatabase(strConnect)
        Dim oCmd As System.Data.Common.DbCommand

        'Find the file type extension
        If InStrRev(Filename, ".") > 0 Then
            ' Takes the text after the last dot. For "report.pdf", InStrRev gives 7 and Mid starts
            ' at 8 and returns "pdf", since Mid stops at the end of the string. A name without a
            ' dot looks up an empty extension.
            fileType = Mid(Filename, InStrRev(Filename, ".") + 1, Filename.Length - InStrRev(Filename, ".") + 1)
        End If

        strSQL = "SELECT FileTypeID FROM tbl_FileTypes WHERE FileExtension = @FileExtension"

        oCmd = oDB.GetSqlStringCommand(strSQL)
        oDB.AddInParameter(oCmd, "FileExtension", SqlDbType.NVarChar, fileType)
        rsXML = oDB.ExecuteReader(oCmd)

        ' The file type counts as valid when at least one tbl_FileTypes row has that extension.
        If rsXML.Read Then
            validFile = True
        End If

        rsXML.Close()

        Return validFile
    End Function

End Class
