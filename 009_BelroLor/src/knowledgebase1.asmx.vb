' Returns one knowledge base article as XML. GetKnowledgeBaseArticleByID configures a library
' KnowledgeBase object with the connection string and the KB base URL and has it load the article.
' It then escapes the plain-text fields with XMLSafe and concatenates every field into an
' <Article> element inside a <KB> root. That string is loaded into an XmlDocument and returned.
' Headings and sections carry their markup through CDATA sections instead of being escaped.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel

Imports System.Xml
Imports AlreRen.BelroLor.Library

<WebService(Namespace:="http://servicedesk.example/webservices/")> _
Public Class knowledgebase1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Read when the service instance is constructed and handed to the KnowledgeBase object on each
    ''' call.
    ''' </summary>
    Dim strConnect As String = AppConfiguration.ConnectionStringSettings.ConnectionString
    Dim oGlobalSettings As New AlreRen.BelroLor.Library.GlobalSettings

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        components = New System.ComponentModel.Container()
    End Sub

    Private components As IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' ConnectionString, KBBaseURL and ArticleID must all be set before GetKnowledgeBaseArticle,
    ''' which fills the properties read below.
    ''' </summary>
    <WebMethod()> _
    Public Function GetKnowledgeBaseArticleByID(ByVal intArticleID As Integer) As XmlDocument
        Dim objKnowledgeBase As New AlreRen.BelroLor.Library.KnowledgeBase
        Dim kb As New XmlDocument
        Dim kbdata As String = String.Empty

        objKnowledgeBase.ConnectionString = strConnect
        objKnowledgeBase.KBBaseURL = oGlobalSettings.KBBaseURL

        objKnowledgeBase.ArticleID = intArticleID
        objKnowledgeBase.GetKnowledgeBaseArticle()

        ' The escaped values are written back onto the object, so from here on its title,
        ' category, group and queue properties hold entity-encoded text.
        objKnowledgeBase.ArticleTitle = XMLSafe(objKnowledgeBase.ArticleTitle)
        objKnowledgeBase.Category = XMLSafe(objKnowledgeBase.Category)
        objKnowledgeBase.ArticleGroup1 = XMLSafe(objKnowledgeBase.ArticleGroup1)
        objKnowledgeBase.ArticleGroup2 = XMLSafe(objKnowledgeBase.ArticleGroup2)
        objKnowledgeBase.ArticleGroup3 = XMLSafe(objKnowledgeBase.ArticleGroup3)
        objKnowledgeBase.ArticleGroup4 = XMLSafe(objKnowledgeBase.ArticleGroup4)
        objKnowledgeBase.ArticleGroup5 = XMLSafe(objKnowledgeBase.ArticleGroup5)
        objKnowledgeBase.Queue = XMLSafe(objKnowledgeBase.Queue)

        ' ArticleNum and ArticleURL go in as returned. Headings and sections sit in CDATA, so
        ' their markup stays literal text rather than becoming child elements.
        kbdata = "<Article>" _
            & "<ArticleNum>" + objKnowledgeBase.ArticleNum + "</ArticleNum>" _
            & "<ArticleID>" + objKnowledgeBase.ArticleID.ToString + "</ArticleID>" _
            & "<ArticleQueueID>" + objKnowledgeBase.QueueID.ToString + "</ArticleQueueID>" _
            & "<ArticleQueue>" + objKnowledgeBase.Queue + "</ArticleQueue>" _
            & "<ArticleURL>" + objKnowledgeBase.ArticleURL + "</ArticleURL>" _
            & "<ArticleTitle>" + objKnowledgeBase.ArticleTitle + "</ArticleTitle>" _
            & "<CategoryID>" + CStr(objKnowledgeBase.CategoryID) + "</CategoryID>" _
            & "<Category>" + objKnowledgeBase.Category + "</Category>" _
            & "<ArticleGroup1>" + objKnowledgeBase.ArticleGroup1 + "</ArticleGroup1>" _
            & "<ArticleGroup2>" + objKnowledgeBase.ArticleGroup2 + "</ArticleGroup2>" _
            & "<ArticleGroup3>" + objKnowledgeBase.ArticleGroup3 + "</ArticleGroup3>" _
            & "<ArticleGroup4>" + objKnowledgeBase.ArticleGroup4 + "</ArticleGroup4>" _
            & "<ArticleGroup5>" + objKnowledgeBase.ArticleGroup5 + "</ArticleGroup5>" _
            & "<Heading1><![CDATA[" + objKnowledgeBase.Heading1 + "]]></Heading1>" _
            & "<Heading2><![CDATA[" + objKnowledgeBase.Heading2 + "]]></Heading2>" _
            & "<Heading3><![CDATA[" + objKnowledgeBase.Heading3 + "]]></Heading3>" _
            & "<Heading4><![CDATA[" + objKnowledgeBase.Heading4 + "]]></Heading4>" _
            & "<Heading5><![CDATA[" + objKnowledgeBase.Heading5 + "]]></Heading5>" _
            & "<Heading6><![CDATA[" + objKnowledgeBase.Heading6 + "]]></Heading6>" _
            & "<Heading7><![CDATA[" + objKnowledgeBase.Heading7 + "]]></Heading7>" _
            & "<Section1><![CDATA[" + objKnowledgeBase.Section1 + "]]></Section1>" _
            & "<Section2><![CDATA[" + objKnowledgeBase.Section2 + "]]></Section2>" _
            & "<Section3><![CDATA[" + objKnowledgeBase.Section3 + "]]></Section3>" _
            & "<Section4><![CDATA[" + objKnowledgeBase.Section4 + "]]></Section4>" _
            & "<Section5><![CDATA[" + objKnowledgeBase.Section5 + "]]></Section5>" _
            & "<Section6><![CDATA[" + objKnowledgeBase.Section6 + "]]></Section6>" _
            & "<Section7><![CDATA[" + objKnowledgeBase.Section7 + "]]></Section7>" _
            & "</Article>"
        ' The extra <KB> root gives LoadXml a single top element; callers find the fields at
        ' KB/Article.
        kbdata = "<KB>" + kbdata + "</KB>"
        kb.LoadXml(kbdata)
        Return kb
    End Function

    ''' <summary>
    ''' Same replacement order as in the other services: &amp; first, then &gt; and &lt;, so
    ''' "x&amp;y&lt;z" becomes "x&amp;amp;y&amp;lt;z".
    ''' </summary>
    Function XMLSafe(ByVal strTextData As String) As String
        strTextData = Replace(strTextData, "&", "&amp;")
        strTextData = Replace(strTextData, ">", "&gt;")
        strTextData = Replace(strTextData, "<", "&lt;")
        Return strTextData
    End Function

End Class
