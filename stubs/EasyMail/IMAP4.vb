' Stand-in for Quiksoft.EasyMail.IMAP4 (EasyMail .NET's IMAP4 component). Not the original library: only the members
' the suite calls, working through MailKit's ImapClient. A message set is IMAP's text ("1", "3:5", "2,7"); the
' Integer after it says what its numbers are: 1 = message sequence numbers, 0 = unique IDs (UIDs), as the callers
' use them. Connect needs a licence (License.vb).

Imports System.Net
Imports MailKit
Imports MailKit.Net.Imap
Imports MailKit.Security
Imports MimeKit

Namespace Quiksoft.EasyMail.IMAP4

    Public Enum IMAP4AuthMode
        ''' <summary>The best method the server offers (SASL, then LOGIN).</summary>
        Auto = 0
        ''' <summary>The LOGIN command.</summary>
        Standard = 1
        CRAMMD5 = 2
    End Enum

    ''' <summary>Addresses of an envelope field, read in turn with MoveNext and Current.</summary>
    Public Class AddressList
        Implements IEnumerator

        Private ReadOnly _addresses As List(Of String)
        Private _position As Integer = -1

        Friend Sub New(ByVal addresses As InternetAddressList)
            _addresses = New List(Of String)
            If addresses IsNot Nothing Then
                For Each mb As MailboxAddress In addresses.Mailboxes
                    _addresses.Add(mb.Address)
                Next
            End If
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return _addresses.Count
            End Get
        End Property

        ''' <summary>The address at the current position.</summary>
        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                If _position < 0 OrElse _position >= _addresses.Count Then Throw New InvalidOperationException("MoveNext has not moved to an address.")
                Return _addresses(_position)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            If _position < _addresses.Count Then _position += 1
            Return _position < _addresses.Count
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            _position = -1
        End Sub
    End Class

    Public Class Envelope
        Private ReadOnly _uniqueID As String
        Private ReadOnly _from As AddressList

        Friend Sub New(ByVal summary As IMessageSummary)
            _uniqueID = summary.UniqueId.Id.ToString()
            _from = New AddressList(If(summary.Envelope IsNot Nothing, summary.Envelope.From, Nothing))
        End Sub

        Public ReadOnly Property UniqueID() As String
            Get
                Return _uniqueID
            End Get
        End Property

        Public ReadOnly Property From() As AddressList
            Get
                Return _from
            End Get
        End Property
    End Class

    Public Class EnvelopeCollection
        Inherits ReadOnlyCollectionBase

        Friend Sub Add(ByVal envelope As Envelope)
            InnerList.Add(envelope)
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As Envelope
            Get
                Return CType(InnerList(index), Envelope)
            End Get
        End Property
    End Class

    Public Class IMAP4
        Implements IDisposable

        Private _timeOut As Integer
        Private _client As ImapClient
        Private _folder As IMailFolder

        ''' <summary>Seconds to wait for the server; 0 keeps the default.</summary>
        Public Property TimeOut() As Integer
            Get
                Return _timeOut
            End Get
            Set(ByVal value As Integer)
                _timeOut = value
            End Set
        End Property

        Public Sub Connect(ByVal server As String, ByVal port As Integer)
            Connect(server, port, Nothing)
        End Sub

        ''' <summary>Connects; sslInterface is the value of SSL.GetInterface(), or Nothing for a plain connection.</summary>
        Public Sub Connect(ByVal server As String, ByVal port As Integer, ByVal sslInterface As Object)
            License.Check()
            Logout()
            Dim client As New ImapClient()
            Try
                If _timeOut > 0 Then client.Timeout = _timeOut * 1000
                client.SslProtocols = Quiksoft.EasyMail.SSL.SecureSettings.Protocols(sslInterface)
                client.Connect(server, port, Quiksoft.EasyMail.SSL.SecureSettings.SocketOptions(sslInterface))
            Catch
                client.Dispose()
                Throw
            End Try
            _client = client
        End Sub

        Public Sub Login(ByVal account As String, ByVal password As String, ByVal mode As IMAP4AuthMode)
            Dim client As ImapClient = Connected()
            Dim cred As New NetworkCredential(account, password)
            Select Case mode
                Case IMAP4AuthMode.CRAMMD5
                    client.Authenticate(New SaslMechanismCramMd5(cred))
                Case IMAP4AuthMode.Standard
                    client.AuthenticationMechanisms.Clear()
                    client.Authenticate(cred)
                Case Else
                    client.Authenticate(cred)
            End Select
        End Sub

        ''' <summary>Opens the mailbox (read-write) for the calls that follow; "Inbox" is the user's inbox.</summary>
        Public Sub SelectMailbox(ByVal mailbox As String)
            Dim client As ImapClient = Connected()
            Dim folder As IMailFolder
            If String.Equals(mailbox, "Inbox", StringComparison.OrdinalIgnoreCase) Then
                folder = client.Inbox
            Else
                folder = client.GetFolder(mailbox)
            End If
            folder.Open(FolderAccess.ReadWrite)
            _folder = folder
        End Sub

        ''' <summary>Number of messages in the selected mailbox.</summary>
        Public ReadOnly Property MessageCount() As Integer
            Get
                Return Selected().Count
            End Get
        End Property

        Public Function GetEnvelopes(ByVal messageSet As String, ByVal indexType As Integer) As EnvelopeCollection
            Dim folder As IMailFolder = Selected()
            Dim result As New EnvelopeCollection()
            For Each summary As IMessageSummary In Fetch(folder, messageSet, indexType, MessageSummaryItems.UniqueId Or MessageSummaryItems.Envelope)
                result.Add(New Envelope(summary))
            Next
            Return result
        End Function

        ''' <summary>Writes the raw message(s) of messageSet to stream, one after the other.</summary>
        Public Sub DownloadMessage(ByVal messageSet As String, ByVal indexType As Integer, ByVal stream As Stream)
            If stream Is Nothing Then Throw New ArgumentNullException("stream")
            Dim folder As IMailFolder = Selected()
            Dim uids As IList(Of UniqueId) = UidsOf(folder, messageSet, indexType)
            If uids.Count = 0 Then Throw New ImapProtocolException("No message matches " & messageSet & ".")
            For Each uid As UniqueId In uids
                Using src As Stream = folder.GetStream(uid, "")
                    src.CopyTo(stream)
                End Using
            Next
        End Sub

        ''' <summary>Flags the messages of messageSet \Deleted; Expunge removes them.</summary>
        Public Sub DeleteMessages(ByVal messageSet As String, ByVal indexType As Integer)
            Dim folder As IMailFolder = Selected()
            Dim uids As IList(Of UniqueId) = UidsOf(folder, messageSet, indexType)
            If uids.Count = 0 Then Throw New ImapProtocolException("No message matches " & messageSet & ".")
            folder.AddFlags(uids, MessageFlags.Deleted, True)
        End Sub

        Public Sub Expunge()
            Selected().Expunge()
        End Sub

        Public Sub Logout()
            _folder = Nothing
            If _client Is Nothing Then Return
            Try
                If _client.IsConnected Then _client.Disconnect(True)
            Finally
                _client.Dispose()
                _client = Nothing
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Logout()
        End Sub

        Private Function Connected() As ImapClient
            If _client Is Nothing OrElse Not _client.IsConnected Then Throw New ServiceNotConnectedException("Not connected to an IMAP server.")
            Return _client
        End Function

        Private Function Selected() As IMailFolder
            Connected()
            If _folder Is Nothing Then Throw New InvalidOperationException("No mailbox has been selected.")
            Return _folder
        End Function

        Private Shared Function Fetch(ByVal folder As IMailFolder, ByVal messageSet As String, ByVal indexType As Integer, ByVal items As MessageSummaryItems) As IList(Of IMessageSummary)
            If indexType = 0 Then Return folder.Fetch(ParseUids(messageSet), items)
            Return folder.Fetch(ParseSequence(messageSet, folder.Count), items)
        End Function

        Private Shared Function UidsOf(ByVal folder As IMailFolder, ByVal messageSet As String, ByVal indexType As Integer) As IList(Of UniqueId)
            If indexType = 0 Then Return ParseUids(messageSet)
            Return Fetch(folder, messageSet, indexType, MessageSummaryItems.UniqueId).Select(Function(s) s.UniqueId).ToList()
        End Function

        ''' <summary>Numbers of an IMAP set text ("1", "3:5", "2,7").</summary>
        Private Shared Function ParseNumbers(ByVal messageSet As String) As List(Of Long)
            If String.IsNullOrEmpty(messageSet) Then Throw New ArgumentException("The message set is empty.", "messageSet")
            Dim result As New List(Of Long)
            For Each item As String In messageSet.Split(","c)
                Dim bounds As String() = item.Trim().Split(":"c)
                Dim first As Long = CLng(bounds(0))
                Dim last As Long = If(bounds.Length > 1, CLng(bounds(1)), first)
                If last < first Then
                    Dim t As Long = first
                    first = last
                    last = t
                End If
                For n As Long = first To last
                    If Not result.Contains(n) Then result.Add(n)
                Next
            Next
            Return result
        End Function

        Private Shared Function ParseSequence(ByVal messageSet As String, ByVal count As Integer) As IList(Of Integer)
            Return ParseNumbers(messageSet).Where(Function(n) n >= 1 AndAlso n <= count).Select(Function(n) CInt(n - 1)).ToList()
        End Function

        Private Shared Function ParseUids(ByVal messageSet As String) As IList(Of UniqueId)
            Return ParseNumbers(messageSet).Select(Function(n) New UniqueId(CUInt(n))).ToList()
        End Function

    End Class

End Namespace
