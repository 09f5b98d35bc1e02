Imports System.IO

''' <summary>Helpers of the portal's mail pages.</summary>
Public Class ClientSystemTools

    ''' <summary>Attaches every file staged in the folder strPath (if it exists) to the message.</summary>
    Public Sub AddAttachmentsToMailMessage(ByVal strPath As String, ByVal objMessage As System.Net.Mail.MailMessage)
        If strPath = "" OrElse Not Directory.Exists(strPath) Then Exit Sub
        For Each strFile As String In Directory.GetFiles(strPath)
            objMessage.Attachments.Add(New System.Net.Mail.Attachment(strFile))
        Next
    End Sub

End Class
