' Part of the SQL Server stand-in for the ERP's databases: TDS 7.4 packets, tokens and types
' (what System.Data.SqlClient sends and expects).

Imports System.Numerics

''' <summary>
''' Frames TDS messages over one stream (TdsConn), parses login, batch and RPC payloads into
''' RpcParam values tagged with PostgreSQL type names (TdsReader), and builds reply token streams
''' (TokenWriter) from ColDesc column descriptions; only the types and tokens handled below are
''' covered, where SQL Server supports many more.
''' </summary>
Public Module TdsConst
    Public Const PKT_BATCH As Byte = 1, PKT_RPC As Byte = 3, PKT_REPLY As Byte = 4, PKT_ATTN As Byte = 6
    Public Const PKT_TM As Byte = 14, PKT_LOGIN7 As Byte = 16, PKT_PRELOGIN As Byte = 18
    Public Const TOK_DONE As Byte = &HFD, TOK_DONEPROC As Byte = &HFE, TOK_DONEINPROC As Byte = &HFF
    Public Const DONE_MORE As UShort = 1, DONE_ERROR As UShort = 2, DONE_INXACT As UShort = 4, DONE_COUNT As UShort = &H10, DONE_ATTN As UShort = &H20
    Public Const CMD_SELECT As UShort = &HC1, CMD_INSERT As UShort = &HC3, CMD_DELETE As UShort = &HC4, CMD_UPDATE As UShort = &HC5
    ' Polish_CI_AS: LCID 0x0415, ignore case/kana/width, sort id 0
    Public ReadOnly Collation As Byte() = {&H15, &H4, &HD0, &H0, &H0}
    Public Const ServerName As String = "localhost"
End Module

Public Enum ColKind
    Int
    Bit
    Dec
    Flt
    NVar
    VarBin
    DT2
    [Date]
    Time
    Guid
    DTOffset
End Enum

Public Class ColDesc
    Public Name As String
    Public Kind As ColKind
    Public Size As Integer          ' INTN/FLTN byte size
    Public Prec As Integer = 38, Scale As Integer = -1   ' DECIMAL
    Public AutoScale As Boolean     ' numeric without typmod: the scale of the values
    Public IsMax As Boolean         ' NVARCHAR(MAX) / VARBINARY(MAX)
End Class

''' <summary>Reads and writes TDS packets on one client socket.</summary>
Public Class TdsConn
    Private ReadOnly s As Stream
    Public PacketSize As Integer = 4096
    Private packetId As Byte = 1

    Public Sub New(stream As Stream)
        s = stream
    End Sub

    Private Function ReadFull(buf As Byte(), n As Integer) As Boolean
        Dim off = 0
        While off < n
            Dim r = s.Read(buf, off, n - off)
            If r <= 0 Then Return False
            off += r
        End While
        Return True
    End Function

    ''' <summary>Reads one message (all packets up to end-of-message). Nothing at end of stream.</summary>
    Public Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim ms As New MemoryStream()
        Dim hdr(7) As Byte
        Dim first = True
        Do
            If Not ReadFull(hdr, 8) Then Return Nothing
            Dim len = (CInt(hdr(2)) << 8) Or hdr(3)
            If first Then type = hdr(0) : status = hdr(1) : first = False
            Dim body(len - 9) As Byte
            If len > 8 AndAlso Not ReadFull(body, len - 8) Then Return Nothing
            ms.Write(body, 0, len - 8)
            If (hdr(1) And 1) <> 0 Then Exit Do
        Loop
        Return ms.ToArray()
    End Function

    Public Sub Send(type As Byte, payload As Byte())
        Dim max = PacketSize - 8
        Dim off = 0
        Do
            Dim n = Math.Min(max, payload.Length - off)
            Dim last = off + n >= payload.Length
            Dim pkt(n + 7) As Byte
            pkt(0) = type : pkt(1) = If(last, CByte(1), CByte(0))
            pkt(2) = CByte(((n + 8) >> 8) And 255) : pkt(3) = CByte((n + 8) And 255)
            ' Header bytes 4 and 5 stay zero, so replies carry no session id, unlike SQL Server,
            ' which puts the SPID of the connection there.
            pkt(6) = packetId : packetId = CByte((packetId + 1) And 255)
            Buffer.BlockCopy(payload, off, pkt, 8, n)
            s.Write(pkt, 0, pkt.Length)
            off += n
            If last Then Exit Do
        Loop
        s.Flush()
    End Sub
End Class

''' <summary>Builds the token stream of one reply.</summary>
Public Class TokenWriter
    Public ReadOnly Buf As New MemoryStream()

    Public Sub B(v As Byte)
        Buf.WriteByte(v)
    End Sub
    Public Sub U16(v As Integer)
        B(CByte(v And 255)) : B(CByte((v >> 8) And 255))
    End Sub
    Public Sub I32(v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub I64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub Bytes(b As Byte())
        Buf.Write(b, 0, b.Length)
    End Sub
    Public Sub BVarchar(s As String)
        s = If(s, "")
        If s.Length > 255 Then s = s.Substring(0, 255)
        B(CByte(s.Length)) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Sub UsVarchar(s As String)
        s = If(s, "")
        U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub WithLength(tok As Byte, body As Action(Of TokenWriter))
        Dim t As New TokenWriter()
        body(t)
        B(tok) : U16(CInt(t.Buf.Length)) : Bytes(t.Buf.ToArray())
    End Sub

    Public Sub Done(tok As Byte, status As UShort, curCmd As UShort, count As Long)
        B(tok) : U16(status) : U16(curCmd) : I64(count)
    End Sub

    Public Sub ErrorTok(number As Integer, cls As Byte, msg As String, Optional line As Integer = 1, Optional isInfo As Boolean = False)
        If msg.Length > 4000 Then msg = msg.Substring(0, 4000)
        WithLength(If(isInfo, CByte(&HAB), CByte(&HAA)),
                   Sub(t)
                       t.I32(number) : t.B(1) : t.B(cls)
                       ' The state is always 1 and the procedure name empty here, unlike SQL
                       ' Server, which reports the actual state of the error and the procedure
                       ' that raised it.
                       t.UsVarchar(msg) : t.BVarchar(ServerName) : t.BVarchar("") : t.I32(line)
                   End Sub)
    End Sub

    Public Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        WithLength(&HE3, Sub(t)
                             t.B(type) : t.BVarchar(newValue) : t.BVarchar(oldValue)
                         End Sub)
    End Sub

    Public Sub EnvChangeBytes(type As Byte, newValue As Byte(), oldValue As Byte())
        WithLength(&HE3, Sub(t)
                             t.B(type)
                             t.B(CByte(newValue.Length)) : t.Bytes(newValue)
                             t.B(CByte(oldValue.Length)) : t.Bytes(oldValue)
                         End Sub)
    End Sub

    Public Sub LoginAck()
        WithLength(&HAD, Sub(t)
                             t.B(1)
                             ' The same fixed TDS version and server version bytes go out on every
                             ' login, whatever the client asked for; SQL Server answers with the
                             ' TDS version it agreed on and its own build.
                             t.Bytes({&H74, 0, 0, 4})
                             t.BVarchar("Microsoft SQL Server")
                             t.Bytes({15, 0, 7, &HD0})
                         End Sub)
    End Sub

    Public Sub ReturnStatus(v As Integer)
        B(&H79) : I32(v)
    End Sub

    ' ------------------------------------------------------------ result sets

    Public Sub TypeInfo(c As ColDesc)
        Select Case c.Kind
            Case ColKind.Int : B(&H26) : B(CByte(c.Size))
            Case ColKind.Bit : B(&H68) : B(1)
            ' Every decimal column declares the 17-byte maximum length whatever its precision,
            ' where SQL Server sends 5, 9, 13 or 17 according to the precision; Value below
            ' likewise always writes 17 bytes.
            Case ColKind.Dec : B(&H6A) : B(17) : B(CByte(c.Prec)) : B(CByte(Math.Max(c.Scale, 0)))
            Case ColKind.Flt : B(&H6D) : B(CByte(c.Size))
            ' Non-MAX character and binary columns always declare 8000 bytes, and NVARCHAR ones
            ' always carry the single fixed Collation, unlike SQL Server, which sends each
            ' column's declared length and collation.
            Case ColKind.NVar : B(&HE7) : U16(If(c.IsMax, &HFFFF, 8000)) : Bytes(Collation)
            Case ColKind.VarBin : B(&HA5) : U16(If(c.IsMax, &HFFFF, 8000))
            Case ColKind.DT2 : B(&H2A) : B(7)
            Case ColKind.Date : B(&H28)
            Case ColKind.Time : B(&H29) : B(7)
            Case ColKind.Guid : B(&H24) : B(16)
            Case ColKind.DTOffset : B(&H2B) : B(7)
        End Select
    End Sub

    Public Sub ColMetadata(cols As List(Of ColDesc))
        B(&H81) : U16(cols.Count)
        For Each c In cols
            I32(0)          ' user type
            ' Every column is flagged nullable with user type 0, whereas SQL Server sets these
            ' flags from the column's definition (nullability, identity, updatability and so on).
            U16(&H1)        ' flags: nullable
            TypeInfo(c)
            BVarchar(c.Name)
        Next
    End Sub

    Public Sub Row(cols As List(Of ColDesc), vals As Object())
        B(&HD1)
        For i = 0 To cols.Count - 1
            Value(cols(i), vals(i))
        Next
    End Sub

    Private Shared ReadOnly Day0 As New DateTime(1, 1, 1)

    Public Sub Value(c As ColDesc, v As Object)
        Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case c.Kind
            Case ColKind.Int
                If isNull Then B(0) : Return
                B(CByte(c.Size))
                Select Case c.Size
                    Case 1 : B(Convert.ToByte(v))
                    Case 2 : Bytes(BitConverter.GetBytes(Convert.ToInt16(v)))
                    Case 4 : I32(Convert.ToInt32(v))
                    Case Else : I64(Convert.ToInt64(v))
                End Select
            Case ColKind.Bit
                If isNull Then B(0) : Return
                B(1) : B(If(Convert.ToBoolean(v), CByte(1), CByte(0)))
            Case ColKind.Flt
                If isNull Then B(0) : Return
                B(CByte(c.Size))
                If c.Size = 4 Then Bytes(BitConverter.GetBytes(Convert.ToSingle(v))) Else Bytes(BitConverter.GetBytes(Convert.ToDouble(v)))
            Case ColKind.Dec
                If isNull Then B(0) : Return
                B(17)
                Dim d = Math.Round(Convert.ToDecimal(v), Math.Max(c.Scale, 0), MidpointRounding.AwayFromZero)
                B(If(d < 0, CByte(0), CByte(1)))
                Dim bits = Decimal.GetBits(d)
                Dim mant = (New BigInteger(CLng(bits(2)) And &HFFFFFFFFL) << 64) + (New BigInteger(CLng(bits(1)) And &HFFFFFFFFL) << 32) +
                           New BigInteger(CLng(bits(0)) And &HFFFFFFFFL)
                Dim sc = (bits(3) >> 16) And 255
                If c.Scale > sc Then mant *= BigInteger.Pow(10, c.Scale - sc)
                Dim mb = mant.ToByteArray()
                Dim out(15) As Byte
                Buffer.BlockCopy(mb, 0, out, 0, Math.Min(16, mb.Length))
                Bytes(out)
            Case ColKind.NVar
                Dim bytesV = If(isNull, Nothing, Encoding.Unicode.GetBytes(CStr(v)))
                If c.IsMax Then
                    Plp(bytesV)
                ElseIf isNull Then
                    U16(&HFFFF)
                Else
                    U16(bytesV.Length) : Bytes(bytesV)
                End If
            Case ColKind.VarBin
                Dim bv = If(isNull, Nothing, CType(v, Byte()))
                If c.IsMax Then
                    Plp(bv)
                ElseIf isNull Then
                    U16(&HFFFF)
                Else
                    U16(bv.Length) : Bytes(bv)
                End If
            Case ColKind.DT2
                If isNull Then B(0) : Return
                Dim dt = CType(v, DateTime)
                B(8) : TimePart(dt.TimeOfDay.Ticks) : DatePart(dt)
            Case ColKind.Date
                If isNull Then B(0) : Return
                B(3) : DatePart(CType(v, DateTime))
            Case ColKind.Time
                If isNull Then B(0) : Return
                B(5) : TimePart(CType(v, TimeSpan).Ticks)
            Case ColKind.DTOffset
                If isNull Then B(0) : Return
                Dim d = CType(v, DateTimeOffset)
                Dim u = d.UtcDateTime
                B(10) : TimePart(u.TimeOfDay.Ticks) : DatePart(u) : U16(CInt(d.Offset.TotalMinutes) And &HFFFF)
            Case ColKind.Guid
                If isNull Then B(0) : Return
                B(16) : Bytes(CType(v, Guid).ToByteArray())
        End Select
    End Sub

    Private Sub TimePart(ticks As Long)
        Dim b8 = BitConverter.GetBytes(ticks)
        Buf.Write(b8, 0, 5)
    End Sub

    Private Sub DatePart(d As DateTime)
        Dim days = CInt((d.Date - Day0).TotalDays)
        B(CByte(days And 255)) : B(CByte((days >> 8) And 255)) : B(CByte((days >> 16) And 255))
    End Sub

    Private Sub Plp(data As Byte())
        If data Is Nothing Then I64(-1) : Return
        I64(data.Length)
        Dim off = 0
        While off < data.Length
            Dim n = Math.Min(65536, data.Length - off)
            I32(n) : Buf.Write(data, off, n)
            off += n
        End While
        I32(0)
    End Sub

    ''' <summary>A column description for a .NET value (output parameters).</summary>
    Public Shared Function DescFor(v As Object) As ColDesc
        Dim c As New ColDesc()
        Select Case True
            Case TypeOf v Is Boolean : c.Kind = ColKind.Bit
            Case TypeOf v Is Byte : c.Kind = ColKind.Int : c.Size = 1
            Case TypeOf v Is Short : c.Kind = ColKind.Int : c.Size = 2
            Case TypeOf v Is Integer : c.Kind = ColKind.Int : c.Size = 4
            Case TypeOf v Is Long : c.Kind = ColKind.Int : c.Size = 8
            Case TypeOf v Is Decimal
                c.Kind = ColKind.Dec : c.Scale = (Decimal.GetBits(CDec(v))(3) >> 16) And 255
            Case TypeOf v Is Single : c.Kind = ColKind.Flt : c.Size = 4
            Case TypeOf v Is Double : c.Kind = ColKind.Flt : c.Size = 8
            Case TypeOf v Is DateTime : c.Kind = ColKind.DT2
            Case TypeOf v Is TimeSpan : c.Kind = ColKind.Time
            Case TypeOf v Is Guid : c.Kind = ColKind.Guid
            Case TypeOf v Is Byte() : c.Kind = ColKind.VarBin : c.IsMax = True
            Case Else : c.Kind = ColKind.NVar : c.IsMax = True
        End Select
        Return c
    End Function

    Public Sub ReturnValue(ordinal As Integer, name As String, v As Object)
        Dim c = DescFor(v)
        If c.Kind = ColKind.Dec AndAlso c.Scale < 0 Then c.Scale = 0
        B(&HAC) : U16(ordinal) : BVarchar(name) : B(1) : I32(0) : U16(1)
        TypeInfo(c)
        Value(c, v)
    End Sub
End Class

''' <summary>A parameter of an RPC request.</summary>
Public Class RpcParam
    Public Name As String
    Public Value As Object        ' Nothing for NULL
    Public PgType As String       ' PostgreSQL type; Nothing for strings (sent as unknown)
    Public IsOutput As Boolean
End Class

''' <summary>Reads the request payloads: LOGIN7, SQL batch and RPC.</summary>
Public Class TdsReader
    Private ReadOnly d As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte(), Optional start As Integer = 0)
        d = data : Pos = start
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= d.Length
        End Get
    End Property

    Public Function B() As Byte
        Pos += 1 : Return d(Pos - 1)
    End Function
    Public Function U16() As Integer
        Pos += 2 : Return d(Pos - 2) Or (CInt(d(Pos - 1)) << 8)
    End Function
    Public Function I32() As Integer
        Pos += 4 : Return BitConverter.ToInt32(d, Pos - 4)
    End Function
    Public Function I64() As Long
        Pos += 8 : Return BitConverter.ToInt64(d, Pos - 8)
    End Function
    Public Function Bytes(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Buffer.BlockCopy(d, Pos, r, 0, n) : Pos += n
        Return r
    End Function
    Public Function UStr(chars As Integer) As String
        Dim s = Encoding.Unicode.GetString(d, Pos, chars * 2)
        Pos += chars * 2 : Return s
    End Function

    ''' <summary>Skips the ALL_HEADERS of a batch or RPC.</summary>
    Public Sub SkipAllHeaders()
        If d.Length - Pos >= 4 Then
            Dim total = BitConverter.ToInt32(d, Pos)
            If total >= 4 AndAlso total <= d.Length - Pos Then Pos += total
        End If
    End Sub

    Public Shared Function LoginDatabase(d As Byte()) As String
        Dim ib = d(68) Or (CInt(d(69)) << 8), cch = d(70) Or (CInt(d(71)) << 8)
        Return Encoding.Unicode.GetString(d, ib, cch * 2)
    End Function

    Public Shared Function LoginPacketSize(d As Byte()) As Integer
        Return BitConverter.ToInt32(d, 8)
    End Function

    ''' <summary>Reads one RPC call: procedure name (or id) and its parameters. Returns False at the end.</summary>
    Public Function ReadRpc(ByRef proc As String, params As List(Of RpcParam)) As Boolean
        If AtEnd Then Return False
        Dim nameLen = U16()
        If nameLen = &HFFFF Then
            Dim id = U16()
            Select Case id
                Case 10 : proc = "sp_executesql"
                Case 11 : proc = "sp_prepare"
                Case 12 : proc = "sp_execute"
                Case 13 : proc = "sp_prepexec"
                Case 15 : proc = "sp_unprepare"
                Case Else : proc = "#" & id
            End Select
        Else
            proc = UStr(nameLen)
        End If
        U16() ' option flags
        While Not AtEnd
            Dim nb = d(Pos)
            If nb = &HFF OrElse nb = &H80 Then Pos += 1 : Exit While   ' next RPC in the batch
            Dim p As New RpcParam()
            p.Name = UStr(B())
            p.IsOutput = (B() And 1) <> 0
            ReadTypedValue(p)
            params.Add(p)
        End While
        Return True
    End Function

    Private Function Plp() As Byte()
        Dim total = I64()
        If total = -1 Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n = I32()
            If n = 0 Then Exit Do
            ms.Write(d, Pos, n) : Pos += n
        Loop
        Return ms.ToArray()
    End Function

    Private Shared Function CodePageFor(coll As Byte()) As Encoding
        Dim lcid = coll(0) Or (CInt(coll(1)) << 8) Or ((CInt(coll(2)) And 15) << 16)
        Dim cp = 1252
        ' Only the listed language ids map to 1250 or 1251 and all others fall back to 1252,
        ' whereas SQL Server takes the code page from the full collation.
        Select Case lcid And &H3FF
            Case &H15, &H5, &H1B, &HE, &H18, &H1A, &H24 : cp = 1250
            Case &H19, &H22, &H23 : cp = 1251
        End Select
        Return Encoding.GetEncoding(cp)
    End Function

    Private Shared ReadOnly Day1900 As New DateTime(1900, 1, 1)

    Private Function DateN() As DateTime
        Dim days = d(Pos) Or (CInt(d(Pos + 1)) << 8) Or (CInt(d(Pos + 2)) << 16)
        Pos += 3
        Return New DateTime(1, 1, 1).AddDays(days)
    End Function

    Private Function TimeN(scale As Integer, len As Integer) As TimeSpan
        Dim v As Long = 0
        For x = len - 1 To 0 Step -1
            v = (v << 8) Or d(Pos + x)
        Next
        Pos += len
        For x = scale To 6
            v *= 10
        Next
        Return TimeSpan.FromTicks(v)
    End Function

    Private Sub ReadTypedValue(p As RpcParam)
        Dim t = B()
        Select Case t
            Case &H26, &H30, &H34, &H38, &H7F   ' INTN and fixed ints
                Dim len = If(t = &H26, CInt(B()), If(t = &H30, 1, If(t = &H34, 2, If(t = &H38, 4, 8))))
                Dim vl = If(t = &H26, CInt(B()), len)
                If vl = 0 Then p.Value = Nothing Else p.Value = ReadInt(vl)
                p.PgType = If(len = 8, "bigint", If(len = 4, "integer", "smallint"))
            Case &H68, &H32   ' BITN, BIT
                If t = &H68 Then B()
                Dim vl = If(t = &H68, CInt(B()), 1)
                p.Value = If(vl = 0, Nothing, CObj(B() <> 0))
                p.PgType = "boolean"
            Case &H6A, &H6C   ' DECIMALN, NUMERICN
                B() : B() : Dim scale = B()
                Dim vl = B()
                p.PgType = "numeric"
                If vl > 0 Then
                    Dim sign = B()
                    Dim mag = Bytes(vl - 1)
                    Dim m(15) As Byte
                    Buffer.BlockCopy(mag, 0, m, 0, mag.Length)
                    Dim v = New Decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4), BitConverter.ToInt32(m, 8), sign = 0, CByte(scale))
                    p.Value = v
                End If
            Case &H6D, &H3E, &H3B   ' FLTN, FLT8, FLT4
                Dim len = If(t = &H6D, CInt(B()), If(t = &H3E, 8, 4))
                Dim vl = If(t = &H6D, CInt(B()), len)
                If vl = 4 Then
                    p.Value = BitConverter.ToSingle(d, Pos) : p.PgType = "real"
                ElseIf vl = 8 Then
                    p.Value = BitConverter.ToDouble(d, Pos) : p.PgType = "double precision"
                Else
                    p.PgType = If(len = 4, "real", "double precision")
                End If
                Pos += vl
            Case &H6E, &H3C, &H7A   ' MONEYN, MONEY, MONEY4
                Dim len = If(t = &H6E, CInt(B()), If(t = &H3C, 8, 4))
                Dim vl = If(t = &H6E, CInt(B()), len)
                p.PgType = "numeric"
                If vl = 8 Then
                    Dim hi = I32(), lo = CUInt(I32())
                    p.Value = CDec((CLng(hi) << 32) Or lo) / 10000D
                ElseIf vl = 4 Then
                    p.Value = CDec(I32()) / 10000D
                End If
            Case &H6F, &H3D, &H3A   ' DATETIMN, DATETIME, DATETIM4
                Dim len = If(t = &H6F, CInt(B()), If(t = &H3D, 8, 4))
                Dim vl = If(t = &H6F, CInt(B()), len)
                p.PgType = "timestamp"
                If vl = 8 Then
                    Dim days = I32(), ticks = CUInt(I32())
                    p.Value = Day1900.AddDays(days).AddTicks(CLng(Math.Round(ticks * 10000000.0 / 300.0)))
                ElseIf vl = 4 Then
                    Dim days = U16(), mins = U16()
                    p.Value = Day1900.AddDays(days).AddMinutes(mins)
                End If
            Case &H28   ' DATEN
                p.PgType = "date"
                If B() = 3 Then p.Value = DateN()
            Case &H29, &H2A, &H2B   ' TIMEN, DATETIME2N, DATETIMEOFFSETN
                Dim scale = B()
                Dim vl = B()
                p.PgType = If(t = &H29, "time", If(t = &H2A, "timestamp", "timestamptz"))
                If vl > 0 Then
                    Dim tl = If(scale <= 2, 3, If(scale <= 4, 4, 5))
                    Dim tm = TimeN(scale, tl)
                    If t = &H29 Then
                        p.Value = tm
                    Else
                        Dim dt = DateN().Add(tm)
                        If t = &H2B Then
                            U16()   ' offset: the value is kept in UTC
                            p.Value = DateTime.SpecifyKind(dt, DateTimeKind.Utc)
                        Else
                            p.Value = dt
                        End If
                    End If
                End If
            Case &HE7, &HEF, &HA7, &HAF   ' NVARCHAR, NCHAR, VARCHAR, CHAR
                Dim maxLen = U16()
                Dim coll = Bytes(5)
                Dim raw As Byte()
                If maxLen = &HFFFF Then
                    raw = Plp()
                Else
                    Dim vl = U16()
                    raw = If(vl = &HFFFF, Nothing, Bytes(vl))
                End If
                If raw IsNot Nothing Then p.Value = If(t = &HE7 OrElse t = &HEF, Encoding.Unicode.GetString(raw), CodePageFor(coll).GetString(raw))
            Case &H63, &H23   ' NTEXT, TEXT
                I32()
                Dim coll = Bytes(5)
                Dim vl = I32()
                If vl >= 0 Then
                    Dim raw = Bytes(vl)
                    p.Value = If(t = &H63, Encoding.Unicode.GetString(raw), CodePageFor(coll).GetString(raw))
                End If
            Case &HA5, &HAD   ' VARBINARY, BINARY
                Dim maxLen = U16()
                p.PgType = "bytea"
                If maxLen = &HFFFF Then
                    p.Value = Plp()
                Else
                    Dim vl = U16()
                    If vl <> &HFFFF Then p.Value = Bytes(vl)
                End If
            Case &H22   ' IMAGE
                I32()
                p.PgType = "bytea"
                Dim vl = I32()
                If vl >= 0 Then p.Value = Bytes(vl)
            Case &H24   ' GUID
                B()
                p.PgType = "uuid"
                Dim vl = B()
                If vl = 16 Then p.Value = New Guid(Bytes(16))
            Case &HF1   ' XML
                If B() = 1 Then
                    UStr(B()) : UStr(B()) : UStr(U16())
                End If
                Dim raw = Plp()
                If raw IsNot Nothing Then p.Value = Encoding.Unicode.GetString(raw)
            Case Else
                ' Types outside the cases above, such as sql_variant or table-valued parameters,
                ' are rejected here, although SQL Server accepts them.
                Throw New TsqlException("The stand-in cannot read parameters of TDS type 0x" & t.ToString("X2") & ".", 8016)
        End Select
    End Sub

    Private Function ReadInt(len As Integer) As Object
        Select Case len
            Case 1 : Return CShort(B())
            Case 2
                Pos += 2 : Return BitConverter.ToInt16(d, Pos - 2)
            Case 4 : Return I32()
            Case Else : Return I64()
        End Select
    End Function
End Class
