' Stores column mappings as XML files in a mappings folder beside the service, returns them to
' script callers as JSON, and removes per-upload temp folders. Every caller-supplied file or
' folder name first goes through ResolveInFolder, which builds a full path and throws if that path
' lies outside its base folder. Saving writes one numbered element per comma-separated value.
' Loading numbers the child elements from 1.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.OleDb

Imports System.Xml
Imports System.IO
Imports System.Web.Script.Services

<System.Web.Script.Services.ScriptService()> <System.Web.Services.WebService(Namespace:="http://tempuri.org/")> <System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> <ToolboxItem(False)> _
Public Class contacts_mapping_service
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Load saved mapping file
    ''' </summary>
    <WebMethod()> _
    Public Function LoadMappingFile(ByVal Filename As String) As String
        Dim ret As String

        Dim MappingPath As String = Server.MapPath("..\mappings\")

        Dim doc As New XmlDocument
        Dim sFilename As String = Filename
        ' No ".mp" extension is added here, unlike in SaveMappingFile, so callers must pass the
        ' stored name as written.
        sFilename = ResolveInFolder(MappingPath, sFilename)

        doc.Load(sFilename)

        ret = String.Empty

        If doc.HasChildNodes = True Then
            ' Find element
            Dim elems As XmlNodeList = doc.GetElementsByTagName("mappings")
            ' The count runs across all mappings elements, so numbering continues from one element
            ' into the next. Each number is emitted as a JSON string, such as "1".
            Dim RecCount As Integer = 1

            For Each elem As XmlNode In elems
                ' Get nodes
                For Each node As XmlNode In elem.ChildNodes
                    ' Puts a comma before every record but the first, so three nodes give two
                    ' separators.
                    If RecCount > 1 Then
                        ret &= "," & vbCrLf
                    End If
                    ret &= vbCrLf & "{""column"":""" & RecCount & """, ""name"":""" & System.Web.HttpUtility.JavaScriptStringEncode(node.InnerText) & """}" & vbCrLf
                    RecCount += 1
                Next
            Next

        End If

        ' The wrapper is added even when no nodes were found, which yields an empty Columns array.
        ret = "{""Columns"":[" & vbCrLf & ret & vbCrLf & "]}"

        Return ret
    End Function

    ''' <summary>
    ''' Save mapping configuration
    ''' </summary>
    <WebMethod()> _
    Public Function SaveMappingFile(ByVal Filename As String, ByVal ColumnData As String) As String
        Dim ret As String = String.Empty

        Try
            Dim MappingPath As String = Server.MapPath("..\mappings\")
            Dim sFilename As String = Filename
            sFilename = ResolveInFolder(MappingPath, sFilename)

            Dim tmpfinfo As New FileInfo(sFilename)
            ' "map1" becomes "map1.mp", while "map1.xml" is kept as it is.
            If tmpfinfo.Extension = "" Then
                sFilename &= ".mp"
            End If
            tmpfinfo = Nothing

            Using writer As New XmlTextWriter(sFilename, System.Text.Encoding.UTF8)

                writer.WriteStartElement("mappings")

                ' Write data to mapping file
                Dim tmpArray() As String
                Dim Val As String
                Dim x As Integer

                ' Commas are not escaped, so "A,B" becomes column1=A and column2=B.
                tmpArray = Split(ColumnData, ",")

                For x = 0 To tmpArray.Length - 1
                    Val = tmpArray(x)

                    writer.WriteString(vbCrLf & vbTab)
                    writer.WriteElementString("column" & (x + 1).ToString, Val)
                Next

                writer.WriteString(vbCrLf)
                writer.WriteEndElement()
                writer.Close()
            End Using

            ret = "Mapping file saved!"
        Catch ex As Exception
            ' Failures come back as a message string rather than as a service fault.
            ret = "Error saving mapping: " & ex.Message
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Delete upload temp files
    ''' </summary>
    <WebMethod()> _
    Public Function DeleteUploadFiles(ByVal UpdateGUID As String) As Integer
        ' A missing folder is not treated as an error, and 1 is returned either way.
        Dim ret As Integer = 1

        Dim UploadPath As String = ResolveInFolder(Server.MapPath("..\upload\"), UpdateGUID)
        If Directory.Exists(UploadPath) Then
            Dim di As New IO.DirectoryInfo(UploadPath)
            For Each UploadFile As IO.FileInfo In di.GetFiles("*.*")
                If UploadFile.Exists Then UploadFile.Delete()
            Next

            ' The delete is not recursive, so it needs the folder to be empty. That is why the
            ' files are deleted first.
            Directory.Delete(UploadPath)
        End If

        Return ret
    End Function

    Private Shared Function ResolveInFolder(ByVal BaseFolder As String, ByVal Name As String) As String
        Dim basePath As String = Path.GetFullPath(BaseFolder)
        ' The trailing separator makes the prefix test reject sibling folders such as "mappings2".
        If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            basePath &= Path.DirectorySeparatorChar
        End If
        ' A Nothing name is treated as empty, which resolves to the base folder itself.
        Dim fullPath As String = Path.GetFullPath(Path.Combine(basePath, If(Name, String.Empty)))
        If Not fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("Path is outside the base folder.")
        End If
        Return fullPath
    End Function

End Class
