' Stand-in for SQL Server: the TDS data types (TYPE_INFO and values) the framework's SqlClient sends and reads.
Imports System.Numerics
Imports System.Globalization

Public Class TdsType
    Public Const NullType As Byte = &H1F, Int1 As Byte = &H30, Bit As Byte = &H32, Int2 As Byte = &H34, Int4 As Byte = &H38
    Public Const DateTim4 As Byte = &H3A, Flt4 As Byte = &H3B, Money As Byte = &H3C, DateTime As Byte = &H3D, Flt8 As Byte = &H3E
    Public Const Money4 As Byte = &H7A, Int8 As Byte = &H7F
    Public Const Guid As Byte = &H24, IntN As Byte = &H26, BitN As Byte = &H68, DecimalN As Byte = &H6A, NumericN As Byte = &H6C
    Public Const FltN As Byte = &H6D, MoneyN As Byte = &H6E, DateTimeN As Byte = &H6F
    Public Const DateN As Byte = &H28, TimeN As Byte = &H29, DateTime2N As Byte = &H2A, DateTimeOffsetN As Byte = &H2B
    Public Const BigVarBinary As Byte = &HA5, BigVarChar As Byte = &HA7, BigBinary As Byte = &HAD, BigChar As Byte = &HAF
    Public Const NVarChar As Byte = &HE7, NChar As Byte = &HEF, Xml As Byte = &HF1
    Public Const Text As Byte = &H23, NText As Byte = &H63, Image As Byte = &H22, SqlVariant As Byte = &H62

    Public Shared ReadOnly DefaultCollation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared _ansi As Encoding

    Public Code As Byte
    Public MaxLen As Integer
    Public Precision As Byte
    Public Scale As Byte
    Public Collation As Byte() = DefaultCollation

    Public Shared ReadOnly Property Ansi As Encoding
        Get
            If _ansi Is Nothing Then
                Try
                    ' Non-Unicode text is always encoded and decoded with this one code page
                    ' (1252, or 28591 where 1252 cannot be loaded), and the Collation bytes are
                    ' never consulted, whereas SQL Server uses the code page of the column's
                    ' collation.
                    _ansi = Encoding.GetEncoding(1252)
                Catch ex As Exception
                    _ansi = Encoding.GetEncoding(28591)
                End Try
            End If
            Return _ansi
        End Get
    End Property

    Public Sub New(code As Byte, Optional maxLen As Integer = 0)
        Me.Code = code
        Me.MaxLen = maxLen
    End Sub

    Public ReadOnly Property IsPlp As Boolean
        Get
            Return (Code = NVarChar OrElse Code = BigVarChar OrElse Code = BigVarBinary) AndAlso MaxLen = &HFFFF OrElse Code = Xml
        End Get
    End Property

    Private ReadOnly Property IsUShortLen As Boolean
        Get
            Return Code = BigVarBinary OrElse Code = BigVarChar OrElse Code = BigBinary OrElse Code = BigChar OrElse Code = NVarChar OrElse Code = NChar
        End Get
    End Property

    Private ReadOnly Property HasCollation As Boolean
        Get
            Return Code = BigVarChar OrElse Code = BigChar OrElse Code = NVarChar OrElse Code = NChar OrElse Code = Text OrElse Code = NText
        End Get
    End Property

    Private Shared Function FixedLength(code As Byte) As Integer
        Select Case code
            Case NullType : Return 0
            Case Int1, Bit : Return 1
            Case Int2 : Return 2
            Case Int4, DateTim4, Flt4, Money4 : Return 4
            Case Money, DateTime, Flt8, Int8 : Return 8
        End Select
        Return -1
    End Function

    Private Shared Function TimeBytes(scale As Integer) As Integer
        If scale <= 2 Then Return 3
        If scale <= 4 Then Return 4
        Return 5
    End Function

    ''' <summary>Reads a TYPE_INFO (as in RPC parameters and COLMETADATA).</summary>
    Public Shared Function ReadInfo(r As TdsReader) As TdsType
        Dim t As New TdsType(r.ReadByte())
        Dim fixedLen = FixedLength(t.Code)
        If fixedLen >= 0 Then
            t.MaxLen = fixedLen
            Return t
        End If
        Select Case t.Code
            Case Guid, IntN, BitN, FltN, MoneyN, DateTimeN, &H25, &H27, &H2D, &H2F
                t.MaxLen = r.ReadByte()
            Case DecimalN, NumericN, &H37, &H3F
                t.MaxLen = r.ReadByte()
                t.Precision = r.ReadByte()
                t.Scale = r.ReadByte()
            Case DateN
                t.MaxLen = 3
            Case TimeN, DateTime2N, DateTimeOffsetN
                t.Scale = r.ReadByte()
            Case Text, NText, Image, SqlVariant
                t.MaxLen = r.ReadInt32()
            Case Xml
                If r.ReadByte() <> 0 Then
                    r.ReadBVarchar() : r.ReadBVarchar() : r.ReadUsVarchar()
                End If
            Case Else
                If t.IsUShortLen Then
                    t.MaxLen = r.ReadUInt16()
                Else
                    ' TDS types with no branch here, such as the user-defined and table types,
                    ' make this throw NotSupportedException rather than being read.
                    Throw New NotSupportedException("TDS type 0x" & Hex(t.Code) & " is not handled by the stand-in")
                End If
        End Select
        If t.HasCollation Then t.Collation = r.ReadBytes(5)
        Return t
    End Function

    Public Sub WriteInfo(w As TdsWriter)
        w.WriteByte(Code)
        If FixedLength(Code) >= 0 Then Return
        Select Case Code
            Case Guid, IntN, BitN, FltN, MoneyN, DateTimeN
                w.WriteByte(MaxLen)
            Case DecimalN, NumericN
                w.WriteByte(MaxLen) : w.WriteByte(Precision) : w.WriteByte(Scale)
            Case DateN
            Case TimeN, DateTime2N, DateTimeOffsetN
                w.WriteByte(Scale)
            Case Text, NText, Image
                w.WriteInt32(MaxLen)
            Case Xml
                w.WriteByte(0)
            Case Else
                w.WriteUInt16(MaxLen)
        End Select
        If HasCollation Then w.WriteBytes(Collation)
    End Sub

    Private Shared ReadOnly BaseDate As New Date(1900, 1, 1)

    ''' <summary>Reads one value of this type; DBNull.Value for NULL.</summary>
    Public Function ReadValue(r As TdsReader) As Object
        Dim bytes As Byte()
        If IsPlp Then
            Dim total = r.ReadUInt64()
            If total = ULong.MaxValue Then Return DBNull.Value
            Dim ms As New MemoryStream()
            Do
                Dim chunk = CInt(r.ReadUInt32())
                If chunk = 0 Then Exit Do
                ms.Write(r.Data, r.Pos, chunk)
                r.Pos += chunk
            Loop
            bytes = ms.ToArray()
        ElseIf FixedLength(Code) >= 0 Then
            If Code = NullType Then Return DBNull.Value
            bytes = r.ReadBytes(MaxLen)
        ElseIf IsUShortLen Then
            Dim n = r.ReadUInt16()
            If n = &HFFFF Then Return DBNull.Value
            bytes = r.ReadBytes(n)
        ElseIf Code = Text OrElse Code = NText OrElse Code = Image Then
            Dim n = r.ReadInt32()
            If n = -1 Then Return DBNull.Value
            bytes = r.ReadBytes(n)
        ElseIf Code = SqlVariant Then
            Dim n = r.ReadInt32()
            If n = 0 Then Return DBNull.Value
            Dim endPos = r.Pos + n
            Dim baseType = r.ReadByte()
            Dim propLen = r.ReadByte()
            Dim inner As New TdsType(baseType)
            Select Case baseType
                Case DecimalN, NumericN
                    inner.Precision = r.ReadByte() : inner.Scale = r.ReadByte()
                Case TimeN, DateTime2N, DateTimeOffsetN
                    inner.Scale = r.ReadByte()
                Case Else
                    ' For every other base type the property bytes, such as a string's collation
                    ' and maximum length, are skipped, so a string inside sql_variant is decoded
                    ' with the fixed Ansi code page or UTF-16, whatever collation it carries.
                    r.Pos += propLen
            End Select
            Return inner.Decode(r.ReadBytes(endPos - r.Pos))
        Else
            Dim n = r.ReadByte()
            If n = 0 Then Return DBNull.Value
            bytes = r.ReadBytes(n)
        End If
        Return Decode(bytes)
    End Function

    Private Function Decode(b As Byte()) As Object
        Select Case Code
            Case Int1 : Return CInt(b(0))
            Case Bit, BitN : Return b(0) <> 0
            Case Int2 : Return CInt(BitConverter.ToInt16(b, 0))
            Case Int4 : Return BitConverter.ToInt32(b, 0)
            Case Int8 : Return BitConverter.ToInt64(b, 0)
            Case IntN
                Select Case b.Length
                    Case 1 : Return CInt(b(0))
                    Case 2 : Return CInt(BitConverter.ToInt16(b, 0))
                    Case 4 : Return BitConverter.ToInt32(b, 0)
                    Case Else : Return BitConverter.ToInt64(b, 0)
                End Select
            Case Flt4 : Return CDbl(BitConverter.ToSingle(b, 0))
            Case Flt8 : Return BitConverter.ToDouble(b, 0)
            Case FltN
                If b.Length = 4 Then Return CDbl(BitConverter.ToSingle(b, 0))
                Return BitConverter.ToDouble(b, 0)
            Case Money, Money4, MoneyN
                If b.Length = 4 Then Return BitConverter.ToInt32(b, 0) / 10000D
                Return ((CLng(BitConverter.ToInt32(b, 0)) << 32) Or CLng(BitConverter.ToUInt32(b, 4))) / 10000D
            Case DateTime, DateTim4, DateTimeN
                If b.Length = 4 Then Return BaseDate.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Dim days = BitConverter.ToInt32(b, 0)
                Dim ticks300 = BitConverter.ToUInt32(b, 4)
                Return BaseDate.AddDays(days).AddMilliseconds(Math.Round(ticks300 * 10D / 3D))
            Case DecimalN, NumericN, &H37, &H3F
                Dim mag(b.Length - 1) As Byte
                Array.Copy(b, 1, mag, 0, b.Length - 1)
                Dim bi As New BigInteger(mag)
                ' CDec of the digit string only covers System.Decimal's range of about 28 to 29
                ' digits, so a value that uses more of the 38-digit precision SQL Server allows
                ' throws OverflowException here.
                Dim d = CDec(bi.ToString()) / CDec(Math.Pow(10, Scale))
                d = Math.Round(d, Scale)
                Return If(b(0) = 0, -d, d)
            Case Guid : Return New System.Guid(b)
            Case DateN : Return New Date(1, 1, 1).AddDays(ReadUInt24(b, 0))
            Case TimeN : Return New TimeSpan(ReadScaled(b, 0, b.Length))
            Case DateTime2N
                Dim tl = b.Length - 3
                Return New Date(1, 1, 1).AddDays(ReadUInt24(b, tl)).AddTicks(ReadScaled(b, 0, tl))
            Case DateTimeOffsetN
                Dim tl = b.Length - 5
                Dim utc = New Date(1, 1, 1).AddDays(ReadUInt24(b, tl)).AddTicks(ReadScaled(b, 0, tl))
                ' The offset is added to the UTC time and then dropped, so the result is a plain
                ' Date with the wall time at that offset, not a value that keeps the offset as SQL
                ' Server's datetimeoffset does.
                Return utc.AddMinutes(BitConverter.ToInt16(b, tl + 3))
            Case NVarChar, NChar, NText, Xml
                Return Encoding.Unicode.GetString(b)
            Case BigVarChar, BigChar, Text, &H27, &H2F
                Return Ansi.GetString(b)
            Case Else
                Return b
        End Select
    End Function

    Private Shared Function ReadUInt24(b As Byte(), p As Integer) As Integer
        Return b(p) Or (CInt(b(p + 1)) << 8) Or (CInt(b(p + 2)) << 16)
    End Function

    Private Function ReadScaled(b As Byte(), p As Integer, n As Integer) As Long
        Dim v As Long = 0
        For i = n - 1 To 0 Step -1
            v = (v << 8) Or b(p + i)
        Next
        For i = Scale To 6
            v *= 10
        Next
        Return v
    End Function

    ''' <summary>Writes one value of this type (NULL for Nothing/DBNull).</summary>
    Public Sub WriteValue(w As TdsWriter, value As Object)
        Dim isNull = value Is Nothing OrElse TypeOf value Is DBNull
        If IsPlp Then
            If isNull Then w.WriteUInt64(ULong.MaxValue) : Return
            Dim data = Encode(value)
            w.WriteUInt64(CULng(data.Length))
            If data.Length > 0 Then
                w.WriteUInt32(CUInt(data.Length))
                w.WriteBytes(data)
            End If
            w.WriteUInt32(0)
            Return
        End If
        If FixedLength(Code) >= 0 Then
            w.WriteBytes(Encode(value))
            Return
        End If
        If IsUShortLen Then
            If isNull Then w.WriteUInt16(&HFFFF) : Return
            Dim data = Encode(value)
            If data.Length > MaxLen Then ReDim Preserve data(MaxLen - 1)
            w.WriteUInt16(data.Length)
            w.WriteBytes(data)
            Return
        End If
        If Code = Text OrElse Code = NText OrElse Code = Image Then
            If isNull Then w.WriteInt32(-1) : Return
            Dim data = Encode(value)
            w.WriteInt32(data.Length)
            w.WriteBytes(data)
            Return
        End If
        If isNull Then w.WriteByte(0) : Return
        Dim bytes = Encode(value)
        w.WriteByte(bytes.Length)
        w.WriteBytes(bytes)
    End Sub

    Private Function Encode(value As Object) As Byte()
        Dim inv = CultureInfo.InvariantCulture
        Select Case Code
            Case IntN, Int1, Int2, Int4, Int8
                Dim n = If(FixedLength(Code) > 0, FixedLength(Code), MaxLen)
                Dim v = Convert.ToInt64(value, inv)
                Select Case n
                    Case 1 : Return {CByte(v And &HFF)}
                    Case 2 : Return BitConverter.GetBytes(CShort(v))
                    Case 4 : Return BitConverter.GetBytes(CInt(v))
                    Case Else : Return BitConverter.GetBytes(v)
                End Select
            Case Bit, BitN
                Return {If(ToBool(value), CByte(1), CByte(0))}
            Case Flt4 : Return BitConverter.GetBytes(Convert.ToSingle(value, inv))
            Case Flt8 : Return BitConverter.GetBytes(Convert.ToDouble(value, inv))
            Case FltN
                If MaxLen = 4 Then Return BitConverter.GetBytes(Convert.ToSingle(value, inv))
                Return BitConverter.GetBytes(Convert.ToDouble(value, inv))
            Case Money, Money4, MoneyN
                Dim v = CLng(Math.Round(Convert.ToDecimal(value, inv) * 10000D))
                If MaxLen = 4 OrElse Code = Money4 Then Return BitConverter.GetBytes(CInt(v))
                Dim res(7) As Byte
                Array.Copy(BitConverter.GetBytes(CInt(v >> 32)), 0, res, 0, 4)
                Array.Copy(BitConverter.GetBytes(CUInt(v And &HFFFFFFFFL)), 0, res, 4, 4)
                Return res
            Case DateTime, DateTim4, DateTimeN
                Dim d = ToDate(value)
                If MaxLen = 4 OrElse Code = DateTim4 Then
                    Dim res4(3) As Byte
                    Array.Copy(BitConverter.GetBytes(CUShort((d.Date - BaseDate).Days)), 0, res4, 0, 2)
                    Array.Copy(BitConverter.GetBytes(CUShort(d.TimeOfDay.TotalMinutes)), 0, res4, 2, 2)
                    Return res4
                End If
                Dim days = (d.Date - BaseDate).Days
                Dim ticks = CUInt(Math.Round(d.TimeOfDay.Ticks / 10000D * 3D / 10D))
                If ticks >= 25920000UI Then
                    days += 1 : ticks = 0
                End If
                Dim res(7) As Byte
                Array.Copy(BitConverter.GetBytes(days), 0, res, 0, 4)
                Array.Copy(BitConverter.GetBytes(ticks), 0, res, 4, 4)
                Return res
            Case DecimalN, NumericN
                Dim d = Math.Round(Convert.ToDecimal(value, inv), Scale)
                Dim s = Math.Abs(d).ToString("F" & Scale.ToString(), inv).Replace(".", "")
                Dim bi = BigInteger.Parse(s, inv)
                Dim mag = bi.ToByteArray()
                Dim len = MaxLen - 1
                Dim res(MaxLen - 1) As Byte
                res(0) = If(d < 0, CByte(0), CByte(1))
                Array.Copy(mag, 0, res, 1, Math.Min(mag.Length, len))
                Return res
            Case Guid
                If TypeOf value Is System.Guid Then Return DirectCast(value, System.Guid).ToByteArray()
                Return New System.Guid(Convert.ToString(value, inv)).ToByteArray()
            Case DateN
                Return UInt24(CInt((ToDate(value).Date - New Date(1, 1, 1)).TotalDays))
            Case DateTime2N
                Dim d = ToDate(value)
                Dim tb = TimeScaled(d.TimeOfDay.Ticks)
                Dim res = New List(Of Byte)(tb)
                res.AddRange(UInt24(CInt((d.Date - New Date(1, 1, 1)).TotalDays)))
                Return res.ToArray()
            Case TimeN
                Dim ts = If(TypeOf value Is TimeSpan, DirectCast(value, TimeSpan), TimeSpan.Parse(Convert.ToString(value, inv), inv))
                Return TimeScaled(ts.Ticks)
            Case NVarChar, NChar, NText, Xml
                Return Encoding.Unicode.GetBytes(ToText(value))
            Case BigVarChar, BigChar, Text
                Return Ansi.GetBytes(ToText(value))
            Case Else
                If TypeOf value Is Byte() Then Return DirectCast(value, Byte())
                Return Encoding.Unicode.GetBytes(ToText(value))
        End Select
    End Function

    Private Function TimeScaled(ticks As Long) As Byte()
        Dim v = ticks
        For i = Scale To 6
            v \= 10
        Next
        Dim n = TimeBytes(Scale)
        Dim res(n - 1) As Byte
        For i = 0 To n - 1
            res(i) = CByte(v And &HFF)
            v >>= 8
        Next
        Return res
    End Function

    Private Shared Function UInt24(v As Integer) As Byte()
        Return {CByte(v And &HFF), CByte((v >> 8) And &HFF), CByte((v >> 16) And &HFF)}
    End Function

    Public Shared Function ToBool(value As Object) As Boolean
        If TypeOf value Is Boolean Then Return DirectCast(value, Boolean)
        If TypeOf value Is String Then
            Dim s = DirectCast(value, String).Trim()
            If s.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return True
            If s.Equals("false", StringComparison.OrdinalIgnoreCase) Then Return False
        End If
        Return Convert.ToDecimal(value, CultureInfo.InvariantCulture) <> 0
    End Function

    Public Shared Function ToDate(value As Object) As Date
        If TypeOf value Is Date Then Return DirectCast(value, Date)
        If TypeOf value Is DateTimeOffset Then Return DirectCast(value, DateTimeOffset).DateTime
        Return Date.Parse(Convert.ToString(value, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
    End Function

    Public Shared Function ToText(value As Object) As String
        If TypeOf value Is String Then Return DirectCast(value, String)
        If TypeOf value Is Boolean Then Return If(DirectCast(value, Boolean), "1", "0")
        ' SQL Server's default style for datetime to string pads the day and the hour to two
        ' places with a space (mon dd yyyy hh:miAM), while this pattern writes them unpadded, so a
        ' day or hour below 10 gives one character less.
        If TypeOf value Is Date Then Return DirectCast(value, Date).ToString("MMM d yyyy h:mmtt", CultureInfo.InvariantCulture)
        If TypeOf value Is Byte() Then Return Encoding.Unicode.GetString(DirectCast(value, Byte()))
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The column type sent for a PostgreSQL result column of the given CLR type.</summary>
    Public Shared Function ForResult(clr As Type, scale As Integer) As TdsType
        If clr Is GetType(Integer) Then Return New TdsType(IntN, 4)
        If clr Is GetType(Long) Then Return New TdsType(IntN, 8)
        If clr Is GetType(Short) Then Return New TdsType(IntN, 2)
        If clr Is GetType(Byte) Then Return New TdsType(IntN, 1)
        If clr Is GetType(Boolean) Then Return New TdsType(BitN, 1)
        If clr Is GetType(Double) Then Return New TdsType(FltN, 8)
        If clr Is GetType(Single) Then Return New TdsType(FltN, 4)
        If clr Is GetType(Decimal) Then Return New TdsType(DecimalN, 17) With {.Precision = 38, .Scale = CByte(Math.Min(scale, 20))}
        If clr Is GetType(Date) OrElse clr Is GetType(DateTimeOffset) Then Return New TdsType(DateTime2N, 8) With {.Scale = 7}
        If clr Is GetType(System.Guid) Then Return New TdsType(Guid, 16)
        If clr Is GetType(Byte()) Then Return New TdsType(BigVarBinary, &HFFFF)
        If clr Is GetType(TimeSpan) Then Return New TdsType(TimeN, 5) With {.Scale = 7}
        Return New TdsType(NVarChar, &HFFFF)
    End Function
End Class
