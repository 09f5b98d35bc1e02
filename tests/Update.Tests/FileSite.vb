' Serves the files under a folder over HTTP on a background thread and records the path of every
' request, so a test can publish files for a program to fetch and afterwards check what it
' fetched. The constructor starts the listener before the worker thread, and Dispose closes the
' listener, which ends the worker's loop.
Imports System.Net
Imports System.Threading

''' <summary>
''' A plain HTTP server over a folder (GET only) for the tests: the installer site and the download site.
''' </summary>
Public Class FileSite
    Implements IDisposable

    Private ReadOnly listener As New HttpListener
    Private ReadOnly root As String
    ''' <summary>
    ''' Filled on the worker thread under SyncLock on the list itself, one entry per request in
    ''' arrival order, including requests that get a 404.
    ''' </summary>
    Public ReadOnly Requests As New List(Of String)

    Public Sub New(ByVal prefix As String, ByVal root As String)
        Me.root = root
        listener.Prefixes.Add(prefix)
        listener.Start()
        Dim worker As New Thread(AddressOf Serve)
        worker.IsBackground = True
        worker.Start()
    End Sub

    Private Sub Serve()
        While listener.IsListening
            Dim context As HttpListenerContext
            Try
                ' GetContext blocks until a request arrives; closing the listener makes it throw,
                ' which leaves the loop and lets the background thread end.
                context = listener.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            ' The path is unescaped and its leading slash removed, so /installer/version.txt maps
            ' to installer/version.txt under root.
            Dim relative As String = Uri.UnescapeDataString(context.Request.Url.AbsolutePath).TrimStart("/"c)
            SyncLock Requests
                Requests.Add(relative)
            End SyncLock
            Dim file As String = Path.Combine(root, relative)
            If IO.File.Exists(file) Then
                Dim data As Byte() = IO.File.ReadAllBytes(file)
                context.Response.ContentLength64 = data.Length
                context.Response.OutputStream.Write(data, 0, data.Length)
            Else
                context.Response.StatusCode = 404
            End If
            context.Response.Close()
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
    End Sub
End Class
