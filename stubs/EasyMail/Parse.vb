' Stand-in for Quiksoft.EasyMail.Parse (EasyMail .NET's MIME parser). Not the original library: only the members the
' suite calls. The message is read with MimeKit; its leaf parts are sorted into body parts (text not marked as an
' attachment), embedded objects (other parts with a Content-ID that are not attachments, served by HTMLStreamView)
' and attachments (the rest). Parsing needs a licence (License.vb).

Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports MimeKit

Namespace Quiksoft.EasyMail.Parse

    Public Enum BodyPartFormat
        ''' <summary>text/plain</summary>
        Text = 0
        ''' <summary>text/plain (same as Text)</summary>
        Plain = Text
        HTML = 1
        ''' <summary>text/enriched, text/richtext</summary>
        Enriched = 2
        Rtf = 3
        Xml = 4
        ''' <summary>any other text type</summary>
        Unknown = 5
    End Enum

    Public Class Address
        Private ReadOnly _email As String
        Private ReadOnly _name As String

        Friend Sub New(ByVal mailbox As MailboxAddress)
            _email = If(mailbox.Address, "")
            _name = If(mailbox.Name, "")
        End Sub

        Public ReadOnly Property EmailAddress() As String
            Get
                Return _email
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        ''' <summary>"Name &lt;address&gt;", or the address alone when there is no name.</summary>
        Public Overrides Function ToString() As String
            If _name = "" Then Return _email
            Return _name & " <" & _email & ">"
        End Function
    End Class

    Public Class AddressCollection
        Inherits ReadOnlyCollectionBase

        Friend Sub New(ByVal list As InternetAddressList)
            For Each mb As MailboxAddress In list.Mailboxes
                InnerList.Add(New Address(mb))
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As Address
            Get
                Return CType(InnerList(index), Address)
            End Get
        End Property

        ''' <summary>The addresses separated by "; ".</summary>
        Public Overrides Function ToString() As String
            Return String.Join("; ", InnerList.Cast(Of Address)().Select(Function(a) a.ToString()))
        End Function
    End Class

    Public Class BodyPart
        Private ReadOnly _format As BodyPartFormat
        Private ReadOnly _bodyText As String

        Friend Sub New(ByVal part As TextPart)
            _bodyText = part.Text
            Dim strSubtype As String = part.ContentType.MediaSubtype.ToLowerInvariant()
            Select Case strSubtype
                Case "plain"
                    _format = BodyPartFormat.Text
                Case "html"
                    _format = BodyPartFormat.HTML
                Case "enriched", "richtext"
                    _format = BodyPartFormat.Enriched
                Case "rtf"
                    _format = BodyPartFormat.Rtf
                Case "xml"
                    _format = BodyPartFormat.Xml
                Case Else
                    _format = BodyPartFormat.Unknown
            End Select
        End Sub

        Public ReadOnly Property Format() As BodyPartFormat
            Get
                Return _format
            End Get
        End Property

        ''' <summary>The decoded text of the part.</summary>
        Public ReadOnly Property BodyText() As String
            Get
                Return _bodyText
            End Get
        End Property
    End Class

    Public Class BodyPartCollection
        Inherits ReadOnlyCollectionBase

        Friend Sub Add(ByVal part As BodyPart)
            InnerList.Add(part)
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As BodyPart
            Get
                Return CType(InnerList(index), BodyPart)
            End Get
        End Property

        ''' <summary>The first body part of that format, or Nothing.</summary>
        Public Function GetBodyPart(ByVal format As BodyPartFormat) As BodyPart
            For Each bp As BodyPart In InnerList
                If bp.Format = format Then Return bp
            Next
            Return Nothing
        End Function
    End Class

    Public Class Attachment
        Private ReadOnly _entity As MimeEntity

        Friend Sub New(ByVal entity As MimeEntity)
            _entity = entity
        End Sub

        ''' <summary>The file name as the message gives it (it may hold a path); empty when it gives none.</summary>
        Public ReadOnly Property Filename() As String
            Get
                Dim strName As String = Nothing
                If TypeOf _entity Is MimePart Then
                    strName = CType(_entity, MimePart).FileName
                ElseIf _entity.ContentDisposition IsNot Nothing Then
                    strName = _entity.ContentDisposition.FileName
                End If
                If strName Is Nothing AndAlso _entity.ContentType IsNot Nothing Then strName = _entity.ContentType.Name
                Return If(strName, "")
            End Get
        End Property

        ''' <summary>The last part of Filename with the characters a file name may not hold replaced by "_".</summary>
        Public Function GetValidFileName() As String
            Dim strName As String = Filename
            Dim intCut As Integer = Math.Max(strName.LastIndexOf("\"c), strName.LastIndexOf("/"c))
            If intCut >= 0 Then strName = strName.Substring(intCut + 1)
            Dim invalid As New HashSet(Of Char)(Path.GetInvalidFileNameChars())
            For Each c As Char In "<>:""/\|?*"
                invalid.Add(c)
            Next
            Dim sb As New System.Text.StringBuilder()
            For Each c As Char In strName
                sb.Append(If(invalid.Contains(c) OrElse Char.IsControl(c), "_"c, c))
            Next
            strName = sb.ToString().Trim()
            If strName = "." OrElse strName = ".." Then strName = ""
            Return strName
        End Function

        ''' <summary>Size of the decoded content in bytes.</summary>
        Public ReadOnly Property Length() As Integer
            Get
                Using ms As New MemoryStream()
                    WriteContent(ms, True)
                    Return CInt(ms.Length)
                End Using
            End Get
        End Property

        ''' <summary>Writes the decoded content to stream.</summary>
        Public Sub Save(ByVal stream As Stream)
            If stream Is Nothing Then Throw New ArgumentNullException("stream")
            WriteContent(stream, True)
        End Sub

        ''' <summary>Writes the content to the file fileName: replacing a file already there only when overwrite is
        ''' True, decoded (decode True) or as it stands in the message (base64, quoted-printable).</summary>
        Public Sub Save(ByVal fileName As String, ByVal overwrite As Boolean, ByVal decode As Boolean)
            If Not overwrite AndAlso File.Exists(fileName) Then Throw New IOException("The file " & fileName & " already exists.")
            Using fs As New FileStream(fileName, FileMode.Create, FileAccess.Write)
                WriteContent(fs, decode)
            End Using
        End Sub

        Private Sub WriteContent(ByVal stream As Stream, ByVal decode As Boolean)
            If TypeOf _entity Is MessagePart Then
                CType(_entity, MessagePart).Message.WriteTo(stream)
            ElseIf TypeOf _entity Is MimePart Then
                Dim part As MimePart = CType(_entity, MimePart)
                If part.Content Is Nothing Then Return
                If decode Then
                    part.Content.DecodeTo(stream)
                Else
                    part.Content.WriteTo(stream)
                End If
            Else
                _entity.WriteTo(stream)
            End If
        End Sub
    End Class

    Public Class AttachmentCollection
        Inherits ReadOnlyCollectionBase

        Friend Sub Add(ByVal attachment As Attachment)
            InnerList.Add(attachment)
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As Attachment
            Get
                Return CType(InnerList(index), Attachment)
            End Get
        End Property
    End Class

    Public Class EmailMessage

        Private ReadOnly _message As MimeMessage
        Private ReadOnly _header As String
        Private ReadOnly _messageID As Guid
        Private ReadOnly _bodyParts As New BodyPartCollection()
        Private ReadOnly _attachments As New AttachmentCollection()
        Private ReadOnly _embedded As New List(Of MimePart)

        ''' <summary>Parses the message read from stream at its current position.</summary>
        Public Sub New(ByVal stream As Stream)
            License.Check()
            If stream Is Nothing Then Throw New ArgumentNullException("stream")
            _message = MimeMessage.Load(stream)

            Using ms As New MemoryStream()
                _message.Headers.WriteTo(ms)
                _header = System.Text.Encoding.UTF8.GetString(ms.ToArray())
            End Using

            If String.IsNullOrEmpty(_message.MessageId) Then
                _messageID = Guid.NewGuid()
            Else
                Using md5 As MD5 = MD5.Create()
                    _messageID = New Guid(md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(_message.MessageId)))
                End Using
            End If

            For Each entity As MimeEntity In _message.BodyParts
                Dim blnAttachment As Boolean = entity.IsAttachment
                If TypeOf entity Is TextPart AndAlso Not blnAttachment Then
                    _bodyParts.Add(New BodyPart(CType(entity, TextPart)))
                ElseIf TypeOf entity Is MimePart AndAlso Not blnAttachment AndAlso Not String.IsNullOrEmpty(entity.ContentId) Then
                    _embedded.Add(CType(entity, MimePart))
                Else
                    _attachments.Add(New Attachment(entity))
                End If
            Next
        End Sub

        Public ReadOnly Property Subject() As String
            Get
                Return _message.Subject
            End Get
        End Property

        ''' <summary>The message's header block as text.</summary>
        Public ReadOnly Property Header() As String
            Get
                Return _header
            End Get
        End Property

        Public ReadOnly Property From() As AddressCollection
            Get
                Return New AddressCollection(_message.From)
            End Get
        End Property

        Public ReadOnly Property [To]() As AddressCollection
            Get
                Return New AddressCollection(_message.To)
            End Get
        End Property

        Public ReadOnly Property CC() As AddressCollection
            Get
                Return New AddressCollection(_message.Cc)
            End Get
        End Property

        Public ReadOnly Property BCC() As AddressCollection
            Get
                Return New AddressCollection(_message.Bcc)
            End Get
        End Property

        ''' <summary>The Date header in local time.</summary>
        Public ReadOnly Property [Date]() As DateTime
            Get
                Return _message.Date.LocalDateTime
            End Get
        End Property

        ''' <summary>An ID for this message: the same for the same Message-ID header, a new one when it has none.</summary>
        Public ReadOnly Property MessageID() As Guid
            Get
                Return _messageID
            End Get
        End Property

        Public ReadOnly Property BodyParts() As BodyPartCollection
            Get
                Return _bodyParts
            End Get
        End Property

        Public ReadOnly Property Attachments() As AttachmentCollection
            Get
                Return _attachments
            End Get
        End Property

        Friend ReadOnly Property Embedded() As List(Of MimePart)
            Get
                Return _embedded
            End Get
        End Property

    End Class

    ''' <summary>The HTML body with its embedded objects as streams: Streams(0) is the HTML (UTF-8), Streams(n) the
    ''' n-th embedded object, and each "cid:" link in Body is replaced by urlPrefix followed by n.</summary>
    Public Class HTMLStreamView
        Implements IDisposable

        Private ReadOnly _body As String
        Private ReadOnly _streams As Stream()

        Public Sub New(ByVal message As EmailMessage, ByVal urlPrefix As String)
            If message Is Nothing Then Throw New ArgumentNullException("message")
            Dim html As BodyPart = message.BodyParts.GetBodyPart(BodyPartFormat.HTML)
            Dim strBody As String = If(html Is Nothing, "", html.BodyText)
            Dim streams As New List(Of Stream)
            streams.Add(Nothing)
            For Each part As MimePart In message.Embedded
                Dim ms As New MemoryStream()
                If part.Content IsNot Nothing Then part.Content.DecodeTo(ms)
                ms.Position = 0
                streams.Add(ms)
                strBody = Regex.Replace(strBody, "cid:" & Regex.Escape(part.ContentId) & "(?![\w.@-])", (urlPrefix & (streams.Count - 1).ToString()).Replace("$", "$$"), RegexOptions.IgnoreCase)
            Next
            streams(0) = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(strBody))
            _body = strBody
            _streams = streams.ToArray()
        End Sub

        Public ReadOnly Property Body() As String
            Get
                Return _body
            End Get
        End Property

        Public ReadOnly Property Streams() As Stream()
            Get
                Return _streams
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each s As Stream In _streams
                If s IsNot Nothing Then s.Dispose()
            Next
        End Sub

    End Class

End Namespace
