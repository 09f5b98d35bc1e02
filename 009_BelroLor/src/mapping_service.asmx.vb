' Stores column-name mappings as XML files in a mappings folder beside the service's parent folder
' and returns them as JSON, and clears per-upload folders. SaveMappingFile turns a comma-separated
' list into a mappings root with numbered column elements. LoadMappingFile reads the children of
' each mappings element back, numbering them from 1. DeleteUploadFiles empties an upload subfolder
' and removes it. The calls share no state, only the folder layout.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Xml

<System.Web.Script.Services.ScriptService()> _
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class assets_mapping_service
    Inherits System.Web.Services.WebService


    <WebMethod()> _
    Public Function LoadMappingFile(ByVal Filename As String) As String
        Dim strDir As String = Server.MapPath("..\mappings\")

        Dim xmlFile As XmlDocument
        xmlFile = New XmlDocument()
        ' External resources such as DTDs are not resolved while loading.
        xmlFile.XmlResolver = Nothing

        ' GetFileName keeps only the last segment of the caller's name, so the lookup stays inside
        ' strDir.
        Dim FilePath As String = System.IO.Path.GetFileName(Filename)

        FilePath = strDir & FilePath

        xmlFile.Load(FilePath)

        Dim myReturnValue As String = String.Empty
        If (xmlFile.HasChildNodes) Then
            Dim xmlMappingNodes As XmlNodeList = xmlFile.GetElementsByTagName("mappings")
            ' The counter is not reset per mappings element, so numbering continues across all of
            ' them.
            Dim i As Integer = 1

            For Each xn As XmlNode In xmlMappingNodes
                Dim xnList As XmlNodeList = xn.ChildNodes

                For Each xNode As XmlNode In xnList
                    If i > 1 Then
                        myReturnValue += "," & vbCrLf
                    End If
                    ' For children "Name" and "Age" this builds {"column":"1","name":"Name"} and
                    ' {"column":"2","name":"Age"}, joined by a comma; the number is emitted as a
                    ' string and the text is JSON-escaped.
                    myReturnValue += vbCrLf & "{""column"":""" & i & """, ""name"":""" & System.Web.HttpUtility.JavaScriptStringEncode(xNode.InnerText) & """}" & vbCrLf

                    i += 1
                Next

            Next

        End If
        ' The wrapper is added even with no nodes, giving an empty Columns array.
        myReturnValue = "{""Columns"":[" & vbCrLf & myReturnValue & vbCrLf & "]}"
        Return myReturnValue
    End Function

    <WebMethod()> _
    Public Function SaveMappingFile(ByVal Filename As String, ByVal ColumnData As String) As String
        Dim strReturn As String = String.Empty
        Try
            Dim strDir As String = Server.MapPath("..\mappings\")

            Dim FilePath As String = System.IO.Path.GetFileName(Filename)

            FilePath = strDir & FilePath
            Dim fileObj As New System.IO.FileInfo(FilePath)
            ' A name with no extension gets ".mp"; an existing extension is kept.
            If fileObj.Extension = "" Then
                FilePath &= ".mp"
            End If
            Dim xmlWrite As XmlTextWriter = New XmlTextWriter(FilePath, System.Text.Encoding.UTF8)

            xmlWrite.WriteStartElement("mappings")

            ' "Name,Age" writes column1=Name and column2=Age; an empty ColumnData gives one empty
            ' column1.
            Dim arrData As String() = Split(ColumnData, ",")
            For i As Integer = 0 To arrData.Length - 1
                Dim strData As String = arrData(i)
                xmlWrite.WriteString(vbCrLf & vbTab)
                xmlWrite.WriteElementString("column" & (i + 1).ToString(), strData)
            Next
            xmlWrite.WriteString(vbCrLf)
            xmlWrite.WriteEndElement()
            xmlWrite.Close()
            strReturn = "Mapping file saved!"
        Catch ex As Exception
            strReturn = "Error saving mapping: " & ex.Message
        End Try
        Return strReturn
    End Function

    <WebMethod()> _
    Public Function DeleteUploadFiles(ByVal UpdateGUID As String) As Integer
        Dim myReturn As Integer = 1
        Dim strFilepath As String = Server.MapPath("..\upload\" & System.IO.Path.GetFileName(UpdateGUID))
        If System.IO.Directory.Exists(strFilepath) Then
            Dim dirObj As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(strFilepath)
            Dim fileObj As IO.FileInfo
            ' Directory.Delete without the recursive flag removes only an empty folder, so files
            ' are deleted first.
            For Each fileObj In dirObj.GetFiles("*.*")
                If fileObj.Exists Then
                    fileObj.Delete()
                End If
            Next
            System.IO.Directory.Delete(strFilepath)
        End If

        ' Returns 1 whether or not the folder existed.
        Return myReturn
    End Function

End Class
