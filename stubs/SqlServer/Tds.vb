' TDS encoding for the SQL Server stand-in: SQL Server column types, the request reader and
' the response token writer (MS-TDS, TDS 7.2 and later as Mono's SqlClient speaks it).
Imports System.Globalization
Imports System.IO
Imports System.Numerics
Imports System.Text
Imports System.Text.RegularExpressions

Public Enum SqlKind
    TinyInt
    SmallInt
    Int
    BigInt
    Bit
    Real
    Float
    [Decimal]
    Money
    DateTime
    DateTime2
    [Date]
    NVarChar
End Enum

''' <summary>A SQL Server type as sent on the wire. MaxChars -1 is NVARCHAR(MAX), sent as PLP.</summary>
Public Class ColType
    Public Kind As SqlKind
    Public MaxChars As Integer = 4000
    Public Precision As Integer = 18
    Public Scale As Integer = 0

    Public Sub New(kind As SqlKind, Optional maxChars As Integer = 4000, Optional precision As Integer = 18, Optional scale As Integer = 0)
        Me.Kind = kind : Me.MaxChars = maxChars : Me.Precision = precision : Me.Scale = scale
    End Sub

    ''' <summary>The type for a column's declared type such as NVARCHAR(50) or DECIMAL(18,2);
    ''' Nothing for an unknown one.</summary>
    Public Shared Function FromDeclared(decl As String) As ColType
        If String.IsNullOrWhiteSpace(decl) Then Return Nothing
        Dim m = Regex.Match(decl.Trim().ToUpperInvariant(), "^(\w+)\s*(?:\(\s*(-?\d+|MAX)\s*(?:,\s*(\d+)\s*)?\))?")
        If Not m.Success Then Return Nothing
        Dim size As Integer = -2, scale As Integer = 0
        If m.Groups(2).Success Then size = If(m.Groups(2).Value = "MAX", -1, CInt(m.Groups(2).Value))
        If m.Groups(3).Success Then scale = CInt(m.Groups(3).Value)
        Select Case m.Groups(1).Value
            Case "BIGINT" : Return New ColType(SqlKind.BigInt)
            Case "INT", "INTEGER" : Return New ColType(SqlKind.Int)
            Case "SMALLINT" : Return New ColType(SqlKind.SmallInt)
            Case "TINYINT" : Return New ColType(SqlKind.TinyInt)
            Case "BIT" : Return New ColType(SqlKind.Bit)
            Case "FLOAT", "DOUBLE", "REAL" : Return New ColType(SqlKind.Float)
            Case "DECIMAL", "NUMERIC" : Return New ColType(SqlKind.Decimal, precision:=If(size > 0, Math.Min(size, 38), 18), scale:=scale)
            ' SMALLMONEY is sent as 8-byte MONEY here, while SQL Server uses the 4-byte form for
            ' it.
            Case "MONEY", "SMALLMONEY" : Return New ColType(SqlKind.Money)
            ' DATETIME2 and SMALLDATETIME columns are described and sent as DATETIME here. SQL
            ' Server keeps them as distinct types, each with its own range and precision.
            Case "DATETIME", "DATETIME2", "SMALLDATETIME" : Return New ColType(SqlKind.DateTime)
            Case "DATE" : Return New ColType(SqlKind.Date)
            Case "NVARCHAR", "VARCHAR", "NCHAR", "CHAR", "TEXT" : Return New ColType(SqlKind.NVarChar, If(size = -1, -1, If(size > 0, Math.Min(size, 4000), 4000)))
            Case "NTEXT" : Return New ColType(SqlKind.NVarChar, -1)
            ' UNIQUEIDENTIFIER is described as NVARCHAR(36) text rather than SQL Server's 16-byte
            ' GUID type.
            Case "UNIQUEIDENTIFIER" : Return New ColType(SqlKind.NVarChar, 36)
        End Select
        Return Nothing
    End Function
End Class

''' <summary>Value conversions between SQLite's values and SQL Server types.</summary>
Public Module Conv
    Public Const DateFormat As String = "yyyy-MM-dd HH:mm:ss.fff"
    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private ReadOnly DateFormats As String() = {DateFormat, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss.FFFFFFF"}

    Public Function Fail(v As Object, typeName As String) As Exception
        Return New TdsError(245, String.Format("Conversion failed when converting the value '{0}' to data type {1}.", v, typeName))
    End Function

    Public Function ToInt64(v As Object) As Long
        Select Case True
            Case TypeOf v Is Long, TypeOf v Is Integer, TypeOf v Is Short, TypeOf v Is Byte : Return CLng(v)
            Case TypeOf v Is Boolean : Return If(CBool(v), 1L, 0L)
            Case TypeOf v Is Double, TypeOf v Is Decimal
                Dim d = CDec(v)
                If d = Math.Truncate(d) Then Return CLng(d)
            Case TypeOf v Is String
                Dim n As Long
                If Long.TryParse(CStr(v).Trim(), NumberStyles.Integer, Inv, n) Then Return n
        End Select
        Throw Fail(v, "int")
    End Function

    Public Function ToDouble(v As Object) As Double
        If TypeOf v Is String Then
            Dim d As Double
            If Double.TryParse(CStr(v).Trim(), NumberStyles.Float, Inv, d) Then Return d
            Throw Fail(v, "float")
        End If
        If TypeOf v Is Byte() Then Throw Fail("binary", "float")
        Return Convert.ToDouble(v, Inv)
    End Function

    Public Function ToDecimal(v As Object) As Decimal
        If TypeOf v Is String Then
            Dim d As Decimal
            If Decimal.TryParse(CStr(v).Trim(), NumberStyles.Float, Inv, d) Then Return d
            Throw Fail(v, "numeric")
        End If
        If TypeOf v Is Byte() Then Throw Fail("binary", "numeric")
        Return Convert.ToDecimal(v, Inv)
    End Function

    Public Function ToDate(v As Object) As DateTime
        If TypeOf v Is DateTime Then Return CDate(v)
        Dim d As DateTime
        If TypeOf v Is String AndAlso (DateTime.TryParseExact(CStr(v).Trim(), DateFormats, Inv, DateTimeStyles.None, d) OrElse
                                       DateTime.TryParse(CStr(v), Inv, DateTimeStyles.None, d)) Then Return d
        Throw Fail(v, "datetime")
    End Function

    Public Function ToText(v As Object) As String
        Select Case True
            Case TypeOf v Is Double : Return CDbl(v).ToString("R", Inv)
            Case TypeOf v Is DateTime : Return CDate(v).ToString(DateFormat, Inv)
            Case TypeOf v Is Byte() : Throw Fail("binary", "nvarchar")
        End Select
        Return Convert.ToString(v, Inv)
    End Function

    ''' <summary>A decoded request value as SQLite stores it: dates as sortable text, booleans as
    ''' 0/1, decimals as REAL.</summary>
    Public Function ForSqlite(v As Object) As Object
        Select Case True
            Case v Is Nothing, TypeOf v Is DBNull : Return Nothing
            Case TypeOf v Is DateTime : Return CDate(v).ToString(DateFormat, Inv)
            Case TypeOf v Is Boolean : Return If(CBool(v), 1L, 0L)
            Case TypeOf v Is Decimal : Return CDbl(CDec(v))
            Case TypeOf v Is Guid : Return v.ToString()
        End Select
        Return v
    End Function
End Module

''' <summary>An error sent to the client as a TDS ERROR token with SQL Server's number.</summary>
Public Class TdsError
    Inherits Exception
    Public ReadOnly Number As Integer
    Public ReadOnly [Class] As Integer

    Public Sub New(number As Integer, message As String, Optional cls As Integer = 16)
        MyBase.New(message)
        Me.Number = number : Me.Class = cls
    End Sub
End Class

''' <summary>One parameter of an RPC request: its name, output flag, wire type and value.</summary>
Public Class RpcParam
    Public Name As String
    Public IsOutput As Boolean
    Public Type As ColType
    Public Value As Object
End Class

''' <summary>Reads the little-endian fields of a request message.</summary>
Public Class TdsReader
    Public ReadOnly Buf As Byte()
    Public Pos As Integer

    Public Sub New(buf As Byte())
        Me.Buf = buf
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= Buf.Length
        End Get
    End Property

    Public Function U8() As Integer
        Pos += 1 : Return Buf(Pos - 1)
    End Function
    Public Function U16() As Integer
        Pos += 2 : Return BitConverter.ToUInt16(Buf, Pos - 2)
    End Function
    Public Function I16() As Integer
        Pos += 2 : Return BitConverter.ToInt16(Buf, Pos - 2)
    End Function
    Public Function I32() As Integer
        Pos += 4 : Return BitConverter.ToInt32(Buf, Pos - 4)
    End Function
    Public Function U32() As Long
        Pos += 4 : Return BitConverter.ToUInt32(Buf, Pos - 4)
    End Function
    Public Function I64() As Long
        Pos += 8 : Return BitConverter.ToInt64(Buf, Pos - 8)
    End Function
    Public Function Bytes(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(Buf, Pos, b, 0, n) : Pos += n
        Return b
    End Function
    Public Function Ucs2(chars As Integer) As String
        Pos += chars * 2 : Return Encoding.Unicode.GetString(Buf, Pos - chars * 2, chars * 2)
    End Function
    Public Function BVarchar() As String
        Return Ucs2(U8())
    End Function

    ''' <summary>Skips ALL_HEADERS (transaction descriptor etc.) at the start of a batch, RPC or
    ''' transaction manager request; the session keeps its own transaction state.</summary>
    Public Sub SkipAllHeaders()
        Dim total = BitConverter.ToInt32(Buf, 0)
        If total >= 4 AndAlso total <= Buf.Length Then Pos = total
    End Sub

    ''' <summary>Reads a TYPE_INFO: the SQL Server type, plus the wire token and length field
    ''' that Value needs to decode the value.</summary>
    Public Function TypeInfo(ByRef wire As Integer, ByRef maxLen As Integer) As ColType
        wire = U8() : maxLen = 0
        Select Case wire
            Case &H30 : Return New ColType(SqlKind.TinyInt)
            Case &H32 : Return New ColType(SqlKind.Bit)
            Case &H34 : Return New ColType(SqlKind.SmallInt)
            Case &H38 : Return New ColType(SqlKind.Int)
            Case &H7F : Return New ColType(SqlKind.BigInt)
            Case &H3B : Return New ColType(SqlKind.Real)
            Case &H3E : Return New ColType(SqlKind.Float)
            Case &H3C, &H7A : Return New ColType(SqlKind.Money)
            Case &H3D, &H3A : Return New ColType(SqlKind.DateTime)
            Case &H1F : Return New ColType(SqlKind.NVarChar)
            Case &H26
                maxLen = U8()
                Return New ColType(If(maxLen = 1, SqlKind.TinyInt, If(maxLen = 2, SqlKind.SmallInt, If(maxLen = 4, SqlKind.Int, SqlKind.BigInt))))
            Case &H68 : maxLen = U8() : Return New ColType(SqlKind.Bit)
            Case &H6D : maxLen = U8() : Return New ColType(If(maxLen = 4, SqlKind.Real, SqlKind.Float))
            Case &H6E : maxLen = U8() : Return New ColType(SqlKind.Money)
            Case &H6F : maxLen = U8() : Return New ColType(SqlKind.DateTime)
            Case &H24 : maxLen = U8() : Return New ColType(SqlKind.NVarChar, 36)
            Case &H6A, &H6C
                maxLen = U8()
                Dim p = U8(), s = U8()
                Return New ColType(SqlKind.Decimal, precision:=p, scale:=s)
            Case &H28 : Return New ColType(SqlKind.Date)
            Case &H29, &H2A, &H2B
                maxLen = U8() ' the scale
                ' TIME parameters come back as NVARCHAR(16) text here, whereas SQL Server keeps
                ' them as the time type.
                Return If(wire = &H29, New ColType(SqlKind.NVarChar, 16), New ColType(SqlKind.DateTime2))
            Case &HA7, &HAF, &HE7, &HEF
                maxLen = U16() : Pos += 5 ' collation
                Return New ColType(SqlKind.NVarChar, If(maxLen = &HFFFF, -1, If(wire >= &HE7, maxLen \ 2, Math.Min(maxLen, 4000))))
            Case &H23, &H63
                maxLen = I32() : Pos += 5
                Return New ColType(SqlKind.NVarChar, -1)
        End Select
        Throw New TdsError(8016, String.Format("The stand-in does not take parameters of TDS type 0x{0:X2}.", wire))
    End Function

    ''' <summary>Reads a value of the given wire type as a .NET value (Nothing for NULL).</summary>
    Public Function Value(wire As Integer, maxLen As Integer) As Object
        Select Case wire
            Case &H30 : Return CLng(U8())
            Case &H32 : Return CLng(U8())
            Case &H34 : Return CLng(I16())
            Case &H38 : Return CLng(I32())
            Case &H7F : Return I64()
            Case &H3B : Pos += 4 : Return CDbl(BitConverter.ToSingle(Buf, Pos - 4))
            Case &H3E : Pos += 8 : Return BitConverter.ToDouble(Buf, Pos - 8)
            Case &H3C : Return Money(8)
            Case &H7A : Return Money(4)
            Case &H3D : Return DateTimeValue(8)
            Case &H3A : Return DateTimeValue(4)
            Case &H1F : Return Nothing
        End Select
        Select Case wire
            Case &HA7, &HAF, &HE7, &HEF
                Dim data As Byte()
                If maxLen = &HFFFF Then
                    data = Plp()
                Else
                    Dim n = U16()
                    data = If(n = &HFFFF, Nothing, Bytes(n))
                End If
                If data Is Nothing Then Return Nothing
                Return If(wire >= &HE7, Encoding.Unicode.GetString(data), Encoding.Latin1.GetString(data))
            Case &H23, &H63
                Dim n = I32()
                If n < 0 Then Return Nothing
                Return If(wire = &H63, Encoding.Unicode.GetString(Bytes(n)), Encoding.Latin1.GetString(Bytes(n)))
        End Select
        Dim len = U8()
        If len = 0 Then Return Nothing
        Select Case wire
            Case &H26 : Return Value(If(len = 1, &H30, If(len = 2, &H34, If(len = 4, &H38, &H7F))), 0)
            Case &H68 : Return CLng(U8())
            Case &H6D : Return Value(If(len = 4, &H3B, &H3E), 0)
            Case &H6E : Return Money(len)
            Case &H6F : Return DateTimeValue(len)
            Case &H24 : Return New Guid(Bytes(16)).ToString()
            Case &H6A, &H6C
                Dim positive = U8() = 1
                Dim mag As New BigInteger(Bytes(len - 1), isUnsigned:=True)
                Return If(positive, 1, -1) * CDec(mag.ToString()) / CDec(BigInteger.Pow(10, curScale).ToString())
            Case &H28 : Return Days(Bytes(3)).ToString("yyyy-MM-dd")
            Case &H29, &H2A, &H2B
                Dim tlen = If(maxLen <= 2, 3, If(maxLen <= 4, 4, 5))
                Dim tb = Bytes(tlen) : ReDim Preserve tb(7)
                Dim t = New TimeSpan(BitConverter.ToInt64(tb, 0) * CLng(Math.Pow(10, 7 - maxLen)))
                If wire = &H29 Then Return t.ToString("hh\:mm\:ss\.fff")
                Dim d = Days(Bytes(3)).Add(t)
                ' For DATETIMEOFFSET the offset is added to the UTC value and then dropped, so the
                ' result is a plain local DateTime. SQL Server keeps the offset as part of the
                ' value.
                If wire = &H2B Then d = d.AddMinutes(I16())
                Return d
        End Select
        Throw New TdsError(8016, "Unreadable parameter value.")
    End Function

    ' The scale of the DECIMAL parameter being read; set by ReadParam before Value.
    Private curScale As Integer

    Private Function Money(len As Integer) As Decimal
        Dim v As Long = If(len = 4, CLng(I32()), (CLng(I32()) << 32) Or U32())
        Return v / 10000D
    End Function

    Private Function DateTimeValue(len As Integer) As DateTime
        Dim base As New DateTime(1900, 1, 1)
        If len = 4 Then Return base.AddDays(U16()).AddMinutes(U16())
        Dim d = I32(), t = U32()
        Return base.AddDays(d).AddMilliseconds(Math.Round(t * 10 / 3.0))
    End Function

    Private Shared Function Days(b As Byte()) As DateTime
        Return New DateTime(1, 1, 1).AddDays(b(0) Or (CInt(b(1)) << 8) Or (CInt(b(2)) << 16))
    End Function

    Private Function Plp() As Byte()
        Dim total = I64()
        If total = -1 Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n = I32()
            If n = 0 Then Exit Do
            ms.Write(Buf, Pos, n) : Pos += n
        Loop
        Return ms.ToArray()
    End Function

    ''' <summary>Reads one RPC parameter: name, status flags, TYPE_INFO, value.</summary>
    Public Function ReadParam() As RpcParam
        Dim p As New RpcParam With {.Name = BVarchar()}
        p.IsOutput = (U8() And 1) <> 0
        Dim wire As Integer, maxLen As Integer
        p.Type = TypeInfo(wire, maxLen)
        curScale = p.Type.Scale
        p.Value = Value(wire, maxLen)
        Return p
    End Function
End Class

''' <summary>Builds a response message token by token.</summary>
Public Class TdsWriter
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34} ' SQL_Latin1_General_CP1_CI_AS
    Public Const DoneMore As Integer = &H1, DoneError As Integer = &H2, DoneCount As Integer = &H10, DoneAttn As Integer = &H20
    Private ReadOnly ms As New MemoryStream()
    Private lastDone As Long = -1

    Public ReadOnly Property Length As Integer
        Get
            Return CInt(ms.Length)
        End Get
    End Property
    Public Function ToArray() As Byte()
        Return ms.ToArray()
    End Function

    Public Sub U8(v As Integer)
        ms.WriteByte(CByte(v And &HFF))
    End Sub
    Public Sub U16(v As Integer)
        U8(v) : U8(v >> 8)
    End Sub
    Public Sub I32(v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub I64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub Bytes(b As Byte())
        ms.Write(b, 0, b.Length)
    End Sub
    Public Sub BVarchar(s As String)
        U8(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Sub USVarchar(s As String)
        U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>Appends what another writer built (a result set made in full before it is sent).</summary>
    Public Sub Append(other As TdsWriter)
        If other.lastDone >= 0 Then lastDone = ms.Length + other.lastDone
        Bytes(other.ToArray())
    End Sub

    Private Sub WithLength(token As Integer, body As TdsWriter)
        U8(token) : U16(body.Length) : Bytes(body.ToArray())
    End Sub

    Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        Dim b As New TdsWriter()
        b.U8(type) : b.BVarchar(newValue) : b.BVarchar(oldValue)
        WithLength(&HE3, b)
    End Sub

    Public Sub EnvChangeBytes(type As Integer, newValue As Byte(), oldValue As Byte())
        Dim b As New TdsWriter()
        b.U8(type) : b.U8(newValue.Length) : b.Bytes(newValue) : b.U8(oldValue.Length) : b.Bytes(oldValue)
        WithLength(&HE3, b)
    End Sub

    ''' <summary>An ERROR (or INFO) token.</summary>
    Public Sub Message(isError As Boolean, number As Integer, cls As Integer, text As String, Optional proc As String = "")
        Dim b As New TdsWriter()
        ' The state byte and the line number are always 1 here. SQL Server reports the state and
        ' line the error actually came from.
        b.I32(number) : b.U8(1) : b.U8(cls) : b.USVarchar(text) : b.BVarchar(Program.ServerName) : b.BVarchar(proc) : b.I32(1)
        WithLength(If(isError, &HAA, &HAB), b)
    End Sub

    ''' <summary>LOGINACK with the TDS version the client asked for (bytes in wire order).</summary>
    Public Sub LoginAck(tdsVersion As Byte())
        Dim b As New TdsWriter()
        ' The server version bytes are fixed whatever the client sends. The TDS version is echoed
        ' back from the login request instead of being chosen by the server.
        b.U8(1) : b.Bytes(tdsVersion) : b.BVarchar("Microsoft SQL Server") : b.U8(11) : b.U8(0) : b.U8(&H8) : b.U8(&H34)
        WithLength(&HAD, b)
    End Sub

    Public Sub Done(token As Integer, status As Integer, curCmd As Integer, count As Long)
        U8(token) : lastDone = ms.Length : U16(status) : U16(curCmd) : I64(count)
    End Sub

    ''' <summary>Clears DONE_MORE on the last DONE written, making it the final one.</summary>
    Public Sub EndResponse()
        If lastDone < 0 Then Done(&HFD, 0, 0, 0) : Return
        Dim buf = ms.GetBuffer()
        buf(CInt(lastDone)) = CByte(buf(CInt(lastDone)) And Not DoneMore)
    End Sub

    Public Sub ColMetadata(names As IList(Of String), types As IList(Of ColType))
        U8(&H81) : U16(names.Count)
        For i = 0 To names.Count - 1
            ' Every column is flagged nullable, and its user type is 0, regardless of how it was
            ' declared. SQL Server reports each column's real nullability.
            I32(0) : U16(&H9) ' nullable, updatable unknown
            TypeInfo(types(i)) : BVarchar(names(i))
        Next
    End Sub

    Public Sub Row(types As IList(Of ColType), values As Object())
        U8(&HD1)
        For i = 0 To types.Count - 1
            Value(types(i), values(i))
        Next
    End Sub

    Public Sub ReturnStatus(v As Integer)
        U8(&H79) : I32(v)
    End Sub

    Public Sub ReturnValue(ordinal As Integer, name As String, t As ColType, v As Object)
        U8(&HAC) : U16(ordinal) : BVarchar(name) : U8(1) : I32(0) : U16(&H1)
        TypeInfo(t) : Value(t, v)
    End Sub

    Public Sub TypeInfo(t As ColType)
        Select Case t.Kind
            Case SqlKind.TinyInt : U8(&H26) : U8(1)
            Case SqlKind.SmallInt : U8(&H26) : U8(2)
            Case SqlKind.Int : U8(&H26) : U8(4)
            Case SqlKind.BigInt : U8(&H26) : U8(8)
            Case SqlKind.Bit : U8(&H68) : U8(1)
            Case SqlKind.Real : U8(&H6D) : U8(4)
            Case SqlKind.Float : U8(&H6D) : U8(8)
            ' DECIMAL always declares the 17-byte length here. SQL Server sizes it by precision,
            ' at 5, 9, 13 or 17 bytes.
            Case SqlKind.Decimal : U8(&H6A) : U8(17) : U8(t.Precision) : U8(t.Scale)
            Case SqlKind.Money : U8(&H6E) : U8(8)
            Case SqlKind.DateTime : U8(&H6F) : U8(8)
            ' DATETIME2 is always described with scale 7, whatever scale the column was declared
            ' with.
            Case SqlKind.DateTime2 : U8(&H2A) : U8(7)
            Case SqlKind.Date : U8(&H28)
            Case SqlKind.NVarChar
                U8(&HE7) : U16(If(t.MaxChars < 0, &HFFFF, Math.Max(1, Math.Min(t.MaxChars, 4000)) * 2)) : Bytes(Collation)
        End Select
    End Sub

    ''' <summary>Writes a value (Nothing or DBNull for NULL) as the type says; a value that does not
    ''' convert throws before anything is written.</summary>
    Public Sub Value(t As ColType, v As Object)
        Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case t.Kind
            Case SqlKind.TinyInt, SqlKind.SmallInt, SqlKind.Int, SqlKind.BigInt
                If isNull Then U8(0) : Return
                Dim n = ToInt64(v)
                Select Case t.Kind
                    Case SqlKind.TinyInt
                        If n < 0 OrElse n > 255 Then Throw Fail(v, "tinyint")
                        U8(1) : U8(CInt(n))
                    Case SqlKind.SmallInt
                        If n < Short.MinValue OrElse n > Short.MaxValue Then Throw Fail(v, "smallint")
                        U8(2) : U16(CInt(n))
                    Case SqlKind.Int
                        If n < Integer.MinValue OrElse n > Integer.MaxValue Then Throw Fail(v, "int")
                        U8(4) : I32(CInt(n))
                    Case Else : U8(8) : I64(n)
                End Select
            Case SqlKind.Bit
                If isNull Then U8(0) : Return
                Dim n = If(TypeOf v Is String AndAlso Boolean.TryParse(CStr(v), Nothing), If(Boolean.Parse(CStr(v)), 1L, 0L), ToInt64(v))
                U8(1) : U8(If(n <> 0, 1, 0))
            Case SqlKind.Real, SqlKind.Float
                If isNull Then U8(0) : Return
                Dim d = ToDouble(v)
                If t.Kind = SqlKind.Real Then U8(4) : Bytes(BitConverter.GetBytes(CSng(d))) Else U8(8) : Bytes(BitConverter.GetBytes(d))
            Case SqlKind.Decimal
                If isNull Then U8(0) : Return
                Dim d = Math.Round(ToDecimal(v), t.Scale, MidpointRounding.AwayFromZero)
                Dim mag = BigInteger.Parse(Math.Abs(d).ToString("F" & t.Scale, CultureInfo.InvariantCulture).Replace(".", ""))
                If mag.ToString().Length > t.Precision Then Throw Fail(v, String.Format("numeric({0},{1})", t.Precision, t.Scale))
                Dim b = mag.ToByteArray()
                ReDim Preserve b(15)
                U8(17) : U8(If(d < 0, 0, 1)) : Bytes(b)
            Case SqlKind.Money
                If isNull Then U8(0) : Return
                Dim m = CLng(Math.Round(ToDecimal(v) * 10000D))
                U8(8) : I32(CInt(m >> 32)) : I32(CInt(m And &HFFFFFFFFL))
            Case SqlKind.DateTime
                If isNull Then U8(0) : Return
                Dim dt = ToDate(v)
                Dim days = (dt.Date - New DateTime(1900, 1, 1)).Days
                Dim ticks = CLng(Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3))
                If ticks >= 25920000 Then days += 1 : ticks = 0
                U8(8) : I32(days) : I32(CInt(ticks And &HFFFFFFFFL))
            Case SqlKind.DateTime2
                If isNull Then U8(0) : Return
                Dim dt = ToDate(v)
                U8(8) : Bytes(BitConverter.GetBytes(dt.TimeOfDay.Ticks).Take(5).ToArray()) : DateBytes(dt)
            Case SqlKind.Date
                If isNull Then U8(0) : Return
                Dim dt = ToDate(v)
                U8(3) : DateBytes(dt)
            Case SqlKind.NVarChar
                Dim data = If(isNull, Nothing, Encoding.Unicode.GetBytes(ToText(v)))
                If t.MaxChars >= 0 Then
                    If isNull Then U16(&HFFFF) : Return
                    U16(data.Length) : Bytes(data)
                ElseIf isNull Then
                    I64(-1)
                Else
                    I64(data.Length)
                    If data.Length > 0 Then I32(data.Length) : Bytes(data)
                    I32(0)
                End If
        End Select
    End Sub

    Private Sub DateBytes(dt As DateTime)
        Dim days = (dt.Date - New DateTime(1, 1, 1)).Days
        U8(days) : U8(days >> 8) : U8(days >> 16)
    End Sub
End Class
