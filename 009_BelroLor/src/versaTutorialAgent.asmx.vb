' Script-callable service returning tutorial data as XML. It delegates to versaTutorialDetails and
' its nested slide class, giving each one the configured connection string before any call.
' GetTutorialSlides builds a single-slide document itself when a slide id is given; otherwise, it
' returns all slides from the detail class.
Imports System.Web.Services
Imports System.Xml

<System.Web.Script.Services.ScriptService()> _
<System.Web.Services.WebService(Namespace:="http://tutorials.example/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<System.ComponentModel.ToolboxItem(False)> _
Public Class versaTutorial
    Inherits System.Web.Services.WebService
    Private strConnect As String = System.Configuration.ConfigurationManager.ConnectionStrings("SqlServerConnectionString").ConnectionString

    <WebMethod()> _
    Public Function GetTutorialList(ByVal mode As Integer) As XmlDocument

        Dim xmlDoc As New XmlDocument
        Dim sData As New versaTutorialDetails
        sData.ConnectionString = strConnect
        xmlDoc = sData.GetTutorialList(mode)
        sData = Nothing
        Return xmlDoc
    End Function

    <WebMethod()> _
    Public Function GetTutorialSlides(ByVal tutorialid As Integer, ByVal slideid As Integer) As XmlDocument
        Dim xmlDoc As New XmlDocument
        Dim sData As New versaTutorialDetails.ixvadorTutorialSlideDetails
        sData.ConnectionString = strConnect
        Dim sXMLData As String = String.Empty
        ' A slide id of zero or less requests every slide of the tutorial.
        If slideid > 0 Then
            sXMLData = String.Empty
            sData.TutorialID = tutorialid
            sData.SlideID = slideid
            ' A slide that GetSlide cannot load yields an empty TutorialSlides element rather than
            ' an error.
            If sData.GetSlide() Then
                sXMLData = "<TutorialSlides>" & vbCrLf & _
                       "<Slides>" & vbCrLf & _
                       "<SlideID>" & sData.SlideID.ToString & "</SlideID>" & vbCrLf & _
                       "<SlideTitle>" & XMLSafe(sData.SlideTitle) & "</SlideTitle>" & vbCrLf & _
                       "<SlideBody>" & XMLSafe(sData.SlideBody) & "</SlideBody>" & vbCrLf & _
                       "</Slides>" & vbCrLf & _
                       "</TutorialSlides>"
                xmlDoc.LoadXml(sXMLData)
            Else
                sXMLData = "<TutorialSlides />"
                xmlDoc.LoadXml(sXMLData)
            End If
        Else
            xmlDoc = sData.GetTutorialSlides(tutorialid)
        End If
        sData = Nothing
        Return xmlDoc
    End Function

    ''' <summary>
    ''' Escapes &amp; first so the entities added afterwards are not escaped twice: "a&lt;b&amp;c"
    ''' becomes "a&amp;lt;b&amp;amp;c". Quotes are left alone, which is enough for element text.
    ''' </summary>
    Public Function XMLSafe(ByVal strTextData As String) As String
        strTextData = Replace(strTextData, "&", "&amp;")
        strTextData = Replace(strTextData, ">", "&gt;")
        strTextData = Replace(strTextData, "<", "&lt;")
        Return strTextData
    End Function

End Class
