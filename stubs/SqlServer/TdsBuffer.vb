' Stand-in for SQL Server: reading and writing the little-endian pieces of TDS messages.
Imports System.Numerics

''' <summary>Reads a TDS message body (after the packet headers were taken off).</summary>
Public Class TdsReader
    Public Data As Byte()
    Public Pos As Integer

    Public Sub New(bytes As Byte(), Optional start As Integer = 0)
        Data = bytes
        Pos = start
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= Data.Length
        End Get
    End Property

    Public Function ReadByte() As Byte
        Dim b = Data(Pos)
        Pos += 1
        Return b
    End Function

    Public Function ReadUInt16() As Integer
        Dim v = BitConverter.ToUInt16(Data, Pos)
        Pos += 2
        Return v
    End Function

    Public Function ReadInt32() As Integer
        Dim v = BitConverter.ToInt32(Data, Pos)
        Pos += 4
        Return v
    End Function

    Public Function ReadUInt32() As UInteger
        Dim v = BitConverter.ToUInt32(Data, Pos)
        Pos += 4
        Return v
    End Function

    Public Function ReadInt64() As Long
        Dim v = BitConverter.ToInt64(Data, Pos)
        Pos += 8
        Return v
    End Function

    Public Function ReadUInt64() As ULong
        Dim v = BitConverter.ToUInt64(Data, Pos)
        Pos += 8
        Return v
    End Function

    Public Function ReadBytes(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(Data, Pos, b, 0, n)
        Pos += n
        Return b
    End Function

    Public Function ReadUnicode(chars As Integer) As String
        Dim s = Encoding.Unicode.GetString(Data, Pos, chars * 2)
        Pos += chars * 2
        Return s
    End Function

    Public Function ReadBVarchar() As String
        Return ReadUnicode(ReadByte())
    End Function

    Public Function ReadUsVarchar() As String
        Return ReadUnicode(ReadUInt16())
    End Function
End Class

''' <summary>Builds a TDS message (token stream) to be cut into packets.</summary>
Public Class TdsWriter
    Private ReadOnly _ms As New MemoryStream()

    Public ReadOnly Property Length As Long
        Get
            Return _ms.Length
        End Get
    End Property

    Public Function ToArray() As Byte()
        Return _ms.ToArray()
    End Function

    Public Sub Clear()
        _ms.SetLength(0)
    End Sub

    Public Sub WriteByte(b As Integer)
        _ms.WriteByte(CByte(b And &HFF))
    End Sub

    Public Sub WriteBytes(b As Byte())
        _ms.Write(b, 0, b.Length)
    End Sub

    Public Sub WriteUInt16(v As Integer)
        WriteBytes(BitConverter.GetBytes(CUShort(v And &HFFFF)))
    End Sub

    Public Sub WriteInt32(v As Integer)
        WriteBytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub WriteUInt32(v As UInteger)
        WriteBytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub WriteInt64(v As Long)
        WriteBytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub WriteUInt64(v As ULong)
        WriteBytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub WriteUnicode(s As String)
        WriteBytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub WriteBVarchar(s As String)
        If s Is Nothing Then s = ""
        WriteByte(s.Length)
        WriteUnicode(s)
    End Sub

    Public Sub WriteUsVarchar(s As String)
        If s Is Nothing Then s = ""
        WriteUInt16(s.Length)
        WriteUnicode(s)
    End Sub

    ''' <summary>A token whose body starts with its USHORT length.</summary>
    Public Sub WriteSized(token As Integer, body As TdsWriter)
        WriteByte(token)
        WriteUInt16(CInt(body.Length))
        WriteBytes(body.ToArray())
    End Sub
End Class
