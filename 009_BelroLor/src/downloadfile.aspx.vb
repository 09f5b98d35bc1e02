Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Security.Cryptography
Imports AlreRen.belroLor.Library                       ' Declare the belroLor classes

''' <summary>
''' Sends a zip that was already built in the temp folder as a single download, then deletes it, so
''' each prepared archive can be fetched only once.
''' </summary>
Public Class downloadfile
    Inherits System.Web.UI.Page

    Private oGlobalSettings As New GlobalSettings

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '------------------------------------------------------------------------------------------------------------------
        ' Assign system-specific settings
        '------------------------------------------------------------------------------------------------------------------
        Dim intRecordID As Integer = -1                         ' The default file variable
        Dim intRecordTypeID As Integer = 1                               ' Stores the RecordType of the Files

        If Not Me.Page.IsPostBack Then          ' Load only if Postback is false
            If IsNumeric(Request.QueryString("recordid")) Then
                '----------------------------------------------------------------------------------------------------------
                ' If the record and the type are supplied on the QueryString
                '----------------------------------------------------------------------------------------------------------
                intRecordID = CInt(Request.QueryString("recordid"))             ' Getting the values from queryString.
                intRecordTypeID = CInt(Request.QueryString("recordtypeid"))     ' Getting the values fromm queryString.
                Dim strDownloadName As String = String.Empty                    ' Assign the proper download name
                Dim strTempFile As String = String.Empty

                ' Only type codes 1, 2, 4 and 8 set a name; 3 and any other value leave it empty,
                ' so nothing is sent.
                Select Case intRecordTypeID
                    Case 1 ' Asset
                        ' A backslash is added only when TempFolder lacks one, e.g. "C:\Temp" and
                        ' "C:\Temp\" both give "C:\Temp\Task - 12.zip".
                        strTempFile = oGlobalSettings.TempFolder & If(oGlobalSettings.TempFolder.LastIndexOf("\") = Len(oGlobalSettings.TempFolder) - 1, "", "\") _
                                   & oGlobalSettings.SysLabels("SysLabel1") & " - " & intRecordID.ToString & ".zip"       ' Asset - #.zip
                        ' Matches the temp file name without its folder, so the browser gets the
                        ' same name the zip was saved under.
                        strDownloadName = oGlobalSettings.SysLabels("SysLabel1") & " - " & intRecordID.ToString & ".zip"
                    Case 2 ' Task
                        strTempFile = oGlobalSettings.TempFolder & If(oGlobalSettings.TempFolder.LastIndexOf("\") = Len(oGlobalSettings.TempFolder) - 1, "", "\") _
                                   & "Task - " & intRecordID.ToString & ".zip"       ' Task - #.zip
                        strDownloadName = "Task - " & intRecordID.ToString & ".zip"
                    Case 4 ' Project
                        strTempFile = oGlobalSettings.TempFolder & If(oGlobalSettings.TempFolder.LastIndexOf("\") = Len(oGlobalSettings.TempFolder) - 1, "", "\") _
                                   & oGlobalSettings.SysLabels("SysLabel33") & " - " & intRecordID.ToString & ".zip"       ' Project - #.zip
                        strDownloadName = oGlobalSettings.SysLabels("SysLabel33") & " - " & intRecordID.ToString & ".zip"
                    Case 8 ' Solution
                        strTempFile = oGlobalSettings.TempFolder & If(oGlobalSettings.TempFolder.LastIndexOf("\") = Len(oGlobalSettings.TempFolder) - 1, "", "\") _
                                   & oGlobalSettings.SysLabels("SysLabel41") & " - " & intRecordID.ToString & ".zip"       ' Solution - #.zip
                        strDownloadName = oGlobalSettings.SysLabels("SysLabel41") & " - " & intRecordID.ToString & ".zip"
                    Case 3 ' Call?? We shouldn't be here.

                End Select

                If strDownloadName <> "" Then

                    Dim fi As FileInfo = New FileInfo(strTempFile)          ' Get the info of the file by converting the sting into fileinfo type

                    ' FileMode.Open requires the zip to exist already; this page does not create
                    ' it.
                    Dim fstream As Object = New FileStream(strTempFile, FileMode.Open, FileAccess.Read)         ' Create a Filestream object to read the file inwards
                    ' Create a binary reader from that filestream
                    Dim binReader As BinaryReader = New BinaryReader(fstream)
                    ' Create a byte array to be filled with data from the file.
                    Dim fdata As Byte() = binReader.ReadBytes(CInt(fi.Length))

                    fstream.Close()             ' Close the filestream
                    binReader.Close()           ' Close the reader.
                    ' The whole file is already in fdata, so it can be deleted before the response
                    ' is written.
                    fi.Delete()                 ' Delete the temp file

                    Response.Clear()            ' We need to clear the response 
                    ' Unbuffered, so the bytes go to the client as they are written.
                    Response.Buffer = False     ' Set the response Buffer properties
                    Response.ContentType = "application/zip" ' Setting the content type to zip file .
                    Response.AddHeader("content-disposition", "filename=""" & strDownloadName & """")  ' Adding the filename to the header section of the response
                    Response.BinaryWrite(fdata) ' Write the byte array using the BinaryWrite method to the client browser.
                    ' Response.End stops page processing so no page markup is appended to the zip
                    ' bytes.
                    Response.End()              ' End the response
                End If

                ' Done

            End If

        End If

    End Sub

End Class
