' Renders a menu into the menu1 literal: on Load it gives a versaMenu the license key from app
' settings and the role, points it at an XML file or an XML string, and writes the BuildMenu
' result. Set xmlsrc or xmlDoc, and role, before Load runs.
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml.XPath
Imports System.Configuration

Public Class versaMenuControl
    Inherits System.Web.UI.UserControl
    
    Protected WithEvents menu1 As Literal
    Dim strXMLSRC As String
    Dim strXMLDoc As String
    Dim strRole As String

    Public Property xmlsrc As String
        Get
            Return strXMLSRC
        End Get
        Set
            strXMLSRC = value
        End Set
    End Property

    Public Property xmlDoc As String
        Get
            Return strXMLDoc
        End Get
        Set
            strXMLDoc = value
        End Set
    End Property

    Public Property role As String
        Get
            Return strRole
        End Get
        Set
            strRole = value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'load license key from appseting configuration file

        Dim myLicenseKey As String = ""
        myLicenseKey = ConfigurationManager.AppSettings("versaMenuLicenseKey")

        Dim vm As New versaMenu
        Dim pPath As String = Request.PhysicalPath
        ' The path keeps the physical path of the requested page up to its last backslash and
        ' appends xmlsrc, so "C:\site\a.aspx" with "m.xml" gives "C:\site\m.xml".
        Dim menuXMLPathFile As String = Left(pPath, InStrRev(pPath, "\")) & strXMLSRC
        vm.LicenseKey = myLicenseKey
        vm.Role = strRole
        ' The file wins when both are set; if neither is set, menu1 is left unchanged.
        If strXMLSRC <> "" Then
            vm.MenuXMLFile = menuXMLPathFile
            menu1.Text = vm.BuildMenu()
        ElseIf strXMLDoc <> "" Then
            vm.MenuXML = strXMLDoc
            menu1.Text = vm.BuildMenu()
        End If
    End Sub

End Class
