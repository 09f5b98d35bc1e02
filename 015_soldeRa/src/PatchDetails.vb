''' <summary>
''' Plain record that carries the directories, application name, connection string, version pair and
''' release notes for one patch run.
''' </summary>
Public Class PatchDetails
    Public UpdateTempDirectory As String
    Public UpdateGenDirectory As String
    Public BackupDirectory As String
    Public ApplicationDirectory As String
    Public ApplicationName As String
    Public ConnectionString As String
    Public CurrentVersion As String
    Public NewerVersion As String
    Public ReleaseNotes As String

End Class
