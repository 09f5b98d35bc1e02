Imports System.IO
Public Class test
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PrintFileSystemEntries("c:\junk")
    End Sub

    Public Sub PrintFileSystemEntries(ByVal path As String)
        Try
            Dim s As String
            Dim entries() As String

            entries = Directory.GetFileSystemEntries(path)

            For Each s In entries
                Response.Write(s & "<br>")
            Next s

        Catch e As ArgumentNullException
            Response.Write("Path is a null reference.")

        Catch e As Security.SecurityException
            Response.Write("The caller does not have the required permission.")

        Catch e As ArgumentException
            Response.Write("Path is an empty string, contains only white spaces, or contains invalid characters.")

        Catch e As IO.DirectoryNotFoundException
            Response.Write("The path encapsulated in the Directory object does not exist.")

        End Try

    End Sub

End Class
