' Stand-in for the patch web service (PatchWebService.asmx) that soldeRa's proxy calls. It serves the one
' method soldeRa uses, NextSRSVersion, answering from the patches that the download folder holds:
' <PatchDownloadFolder>\<UpdateApplication>\<UpdateApplication>_<version>.zip
Imports System.Configuration
Imports System.Web.Services

<WebService(Namespace:="http://tempuri.org/")> _
<WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
Public Class PatchWebService
    Inherits System.Web.Services.WebService

    'the folder the download site serves (PATCH_DOWNLOAD_FOLDER when set, as scripts/update-site.sh does), and the
    'application whose patches are offered
    Public Shared DownloadFolder As String = If(Environment.GetEnvironmentVariable("PATCH_DOWNLOAD_FOLDER"), ConfigurationManager.AppSettings("PatchDownloadFolder"))
    Public Shared ApplicationName As String = ConfigurationManager.AppSettings("UpdateApplication")

    ''' <summary>
    ''' The version of the next patch after currentVersion, or "0" when the folder holds none newer.
    ''' </summary>
    <WebMethod()> _
    Public Function NextSRSVersion(ByVal currentVersion As String) As String
        Return FindNextVersion(DownloadFolder, ApplicationName, currentVersion)
    End Function

    Public Shared Function FindNextVersion(ByVal folder As String, ByVal application As String, ByVal currentVersion As String) As String
        Dim current As Version = ParseVersion(currentVersion)
        Dim nextVersion As Version = Nothing
        Dim nextText As String = "0"
        Dim patchDir As String = Path.Combine(folder, application)

        If current Is Nothing Then current = New Version(0, 0)
        If Not Directory.Exists(patchDir) Then Return nextText

        For Each zipFile As String In Directory.GetFiles(patchDir, application & "_*.zip")
            Dim versionText As String = Path.GetFileNameWithoutExtension(zipFile).Substring(application.Length + 1)
            Dim found As Version = ParseVersion(versionText)
            If found IsNot Nothing AndAlso found > current AndAlso (nextVersion Is Nothing OrElse found < nextVersion) Then
                nextVersion = found
                nextText = versionText
            End If
        Next
        Return nextText
    End Function

    Private Shared Function ParseVersion(ByVal text As String) As Version
        Dim result As Version = Nothing
        If text IsNot Nothing AndAlso Not text.Contains(".") Then text = text & ".0"
        If text Is Nothing OrElse Not Version.TryParse(text.Trim, result) Then Return Nothing
        Return result
    End Function

End Class
