' Stand-in for the versaChat web API, a separate program the suite does not hold. It answers the two calls 009's
' ChatRoom.aspx makes of the service its versaChatWebAPI setting names (the setting ends in "/"):
'   GET <setting>GetCurrentActiveUsers          the users signed in to chat (tbl_ChatAvailableUsers, which 009's
'                                               versaChatLibrary keeps) as a comma-separated list of user IDs
'   GET <setting>GetCurrentChatRooms/<e-mail>/  the user's chat rooms as <versaChatRoom> XML: the rooms this host
'                                               holds, none until a room is made
'   mono VersaChat.exe [--port 8720] [--connection "<connection string of the belroLor database>"]
Imports System.Data.SqlClient
Imports System.Net
Imports System.Text
Imports System.Threading

Public Class ChatHost

    Private listener As HttpListener
    Private connection As String
    ' The chat rooms (each a <versaChatRoomData.ChatRoomDetails> element) by the e-mail address of a user in them.
    Private ReadOnly rooms As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)

    Public Shared Sub Main(ByVal args As String())
        Dim port As String = "8720"
        Dim connection As String = "Data Source=127.0.0.1;Initial Catalog=belroLor;User ID=sa;Password=StandIn#1433"
        For i As Integer = 0 To args.Length - 2
            Select Case args(i)
                Case "--port" : port = args(i + 1)
                Case "--connection" : connection = args(i + 1)
            End Select
        Next
        Dim host As New ChatHost("http://127.0.0.1:" & port & "/", connection)
        Console.WriteLine("versaChat stand-in on http://127.0.0.1:" & port & "/versaChat/")
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Sub New(ByVal prefix As String, ByVal connection As String)
        Me.connection = connection
        listener = New HttpListener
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
                context = listener.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            Try
                Answer(context)
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            Finally
                context.Response.Close()
            End Try
        End While
    End Sub

    Private Sub Answer(ByVal context As HttpListenerContext)
        Dim segments As String() = context.Request.Url.AbsolutePath.Trim("/"c).Split("/"c)
        Dim status As Integer = 200
        Dim contentType As String = "text/plain"
        Dim body As String
        Try
            If segments(segments.Length - 1) = "GetCurrentActiveUsers" Then
                body = String.Join(",", ActiveUsers())
            ElseIf segments.Length > 1 AndAlso segments(segments.Length - 2) = "GetCurrentChatRooms" Then
                Dim held As List(Of String) = Nothing
                rooms.TryGetValue(Uri.UnescapeDataString(segments(segments.Length - 1)), held)
                body = "<versaChatRoom>" & If(held Is Nothing, "", String.Concat(held)) & "</versaChatRoom>"
                contentType = "text/xml"
            Else
                status = 404
                body = "Only GetCurrentActiveUsers and GetCurrentChatRooms/<e-mail>/ are served."
            End If
        Catch ex As Exception
            status = 500
            body = ex.Message
        End Try
        Dim reply As Byte() = Encoding.UTF8.GetBytes(body)
        context.Response.StatusCode = status
        context.Response.ContentType = contentType & "; charset=utf-8"
        context.Response.ContentLength64 = reply.Length
        context.Response.OutputStream.Write(reply, 0, reply.Length)
    End Sub

    ' The IDs of the users signed in to chat.
    Private Function ActiveUsers() As List(Of String)
        Dim ids As New List(Of String)
        Using cn As New SqlConnection(connection)
            cn.Open()
            Using cmd As New SqlCommand("SELECT UserID FROM tbl_ChatAvailableUsers ORDER BY UserID", cn)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        ids.Add(reader("UserID").ToString)
                    End While
                End Using
            End Using
        End Using
        Return ids
    End Function

End Class
