' A plain stand-in for SQL Server (none can be had here) that forwards to PostgreSQL.
' TDS packets and tokens: reading requests and writing responses.

Class TdsReader
    ReadOnly b() As Byte
    Public Pos As Integer
    Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)

    Sub New(data As Byte())
        b = data
    End Sub

    ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= b.Length
        End Get
    End Property

    ReadOnly Property Peek As Byte
        Get
            Return b(Pos)
        End Get
    End Property

    Function U8() As Byte
        Pos += 1
        Return b(Pos - 1)
    End Function

    Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(b, Pos - 2)
    End Function

    Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(b, Pos - 4)
    End Function

    Function Bytes(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Array.Copy(b, Pos, r, 0, n)
        Pos += n
        Return r
    End Function

    Function Ucs2(n As Integer) As String
        Pos += 2 * n
        Return Encoding.Unicode.GetString(b, Pos - 2 * n, 2 * n)
    End Function

    Sub SkipHeaders()
        Pos = BitConverter.ToInt32(b, 0)
    End Sub

    ' Little-endian integer of n bytes padded to 16 bytes.
    Function Padded(n As Integer) As Byte()
        Dim r(15) As Byte
        Array.Copy(b, Pos, r, 0, n)
        Pos += n
        Return r
    End Function

    Function Plp() As Byte()
        Pos += 8
        If BitConverter.ToInt64(b, Pos - 8) = -1 Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim n = I32()
            If n = 0 Then Return ms.ToArray()
            ms.Write(b, Pos, n)
            Pos += n
        Loop
    End Function

    ' One RPC parameter value with its TYPE_INFO, as an Npgsql parameter.
    Function Param(name As String) As NpgsqlParameter
        Dim t = U8(), v As Object = Nothing, dt As NpgsqlDbType
        Select Case t
            Case &H26, &H68, &H6D, &H6F, &H24
                U8()
                Dim n = U8(), x = Padded(n)
                Select Case t
                    Case &H26
                        dt = If(n = 8, NpgsqlDbType.Bigint, NpgsqlDbType.Integer)
                        If n = 8 Then v = BitConverter.ToInt64(x, 0) Else If n > 0 Then v = BitConverter.ToInt32(x, 0) - If(n = 2 AndAlso x(1) >= 128, 65536, 0)
                    Case &H68
                        dt = NpgsqlDbType.Boolean
                        If n > 0 Then v = x(0) <> 0
                    Case &H6D
                        dt = NpgsqlDbType.Double
                        If n = 4 Then v = CDbl(BitConverter.ToSingle(x, 0)) Else If n = 8 Then v = BitConverter.ToDouble(x, 0)
                    Case &H6F
                        dt = NpgsqlDbType.Timestamp
                        If n = 8 Then v = New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(x, 0)).AddTicks(CLng(BitConverter.ToUInt32(x, 4) * 100000L / 3))
                        If n = 4 Then v = New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(x, 0)).AddMinutes(BitConverter.ToUInt16(x, 2))
                    Case Else
                        dt = NpgsqlDbType.Uuid
                        If n = 16 Then v = New Guid(x.Take(16).ToArray())
                End Select
            Case &H6A, &H6C
                U8() : U8()
                Dim sc = U8(), n = U8()
                dt = NpgsqlDbType.Numeric
                If n > 0 Then
                    Dim neg = U8() = 0, x = Padded(n - 1)
                    v = New Decimal(BitConverter.ToInt32(x, 0), BitConverter.ToInt32(x, 4), BitConverter.ToInt32(x, 8), neg, sc)
                End If
            Case &H28, &H29, &H2A
                Dim sc = If(t = &H28, 0, U8()), n = U8()
                dt = If(t = &H28, NpgsqlDbType.Date, If(t = &H29, NpgsqlDbType.Time, NpgsqlDbType.Timestamp))
                If n > 0 Then
                    Dim tn = If(t = &H28, 0, If(t = &H29, n, n - 3))
                    Dim tm = TimeSpan.FromTicks(BitConverter.ToInt64(Padded(tn), 0) * CLng(Math.Pow(10, 7 - sc)))
                    Dim d = DateTime.MinValue.AddDays(If(t = &H29, 0, BitConverter.ToInt32(Padded(3), 0)))
                    v = If(t = &H29, CObj(tm), d.Add(tm))
                End If
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD
                Dim max = U16()
                If t <> &HA5 AndAlso t <> &HAD Then Bytes(5)
                Dim x As Byte()
                If max = &HFFFF Then
                    x = Plp()
                Else
                    Dim n = U16()
                    x = If(n = &HFFFF, Nothing, Bytes(n))
                End If
                dt = If(t = &HA5 OrElse t = &HAD, NpgsqlDbType.Bytea, NpgsqlDbType.Text)
                If x IsNot Nothing Then v = If(dt = NpgsqlDbType.Bytea, CObj(x), If(t = &HE7 OrElse t = &HEF, Encoding.Unicode, Ansi).GetString(x))
            Case Else
                ' Parameter types outside this list are rejected, though SQL Server accepts them.
                Throw New NotSupportedException("parameter type 0x" & t.ToString("X2") & " not supported")
        End Select
        Return New NpgsqlParameter(name, dt) With {.Value = If(v, DBNull.Value)}
    End Function
End Class

Class TdsWriter
    ReadOnly ms As New MemoryStream
    Dim lastDone As Integer = -1
    Shared ReadOnly Coll() As Byte = {&H9, &H4, &HD0, 0, &H34}

    Sub B(x As Integer)
        ms.WriteByte(CByte(x))
    End Sub

    Sub Raw(x As Byte())
        ms.Write(x, 0, x.Length)
    End Sub

    Sub U16(x As Integer)
        Raw(BitConverter.GetBytes(CUShort(x)))
    End Sub

    Sub I32(x As Integer)
        Raw(BitConverter.GetBytes(x))
    End Sub

    Sub I64(x As Long)
        Raw(BitConverter.GetBytes(x))
    End Sub

    Sub BVar(s As String)
        B(s.Length)
        Raw(Encoding.Unicode.GetBytes(s))
    End Sub

    ' A token whose body is preceded by its USHORT length.
    Sub Sized(tok As Byte, body As Action(Of TdsWriter))
        Dim t As New TdsWriter
        body(t)
        B(tok)
        U16(CInt(t.ms.Length))
        t.ms.WriteTo(ms)
    End Sub

    Sub Env(type As Byte, nv As String, ov As String)
        Sized(&HE3, Sub(t)
                        t.B(type) : t.BVar(nv) : t.BVar(ov)
                    End Sub)
    End Sub

    Sub LoginAck(db As String, pkt As Integer)
        Env(1, db, "master")
        Sized(&HE3, Sub(t)
                        t.B(7) : t.B(5) : t.Raw(Coll) : t.B(0)
                    End Sub)
        Sized(&HAD, Sub(t)
                        t.B(1) : t.Raw({&H74, 0, 0, 4}) : t.BVar("PostgreSQL") : t.Raw({11, 0, 0, 0})
                    End Sub)
        Env(4, pkt.ToString(), "4096")
    End Sub

    Sub Err(num As Integer, msg As String)
        Sized(&HAA, Sub(t)
                        t.I32(num) : t.B(1) : t.B(16)
                        t.U16(msg.Length) : t.Raw(Encoding.Unicode.GetBytes(msg))
                        t.BVar("") : t.BVar("") : t.I32(1)
                    End Sub)
    End Sub

    ' DONE (FD), DONEPROC (FE) or DONEINPROC (FF); count < 0 means no DONE_COUNT. The MORE bit is
    ' set on every one and cleared on the last by Send.
    Sub Done(tok As Byte, status As Integer, cmd As Integer, count As Long)
        B(tok)
        lastDone = CInt(ms.Position)
        U16(status Or 1 Or If(count >= 0, &H10, 0))
        U16(cmd)
        I64(Math.Max(count, 0))
    End Sub

    Sub Plp(x As Byte())
        If x Is Nothing Then I64(-1) : Return
        I64(x.Length)
        If x.Length > 0 Then I32(x.Length) : Raw(x)
        I32(0)
    End Sub

    ' COLMETADATA, optional TABNAME/COLINFO from the key info, and the rows.
    Sub Result(rd As NpgsqlDataReader, rows As List(Of Object()), sc As IList(Of Schema.NpgsqlDbColumn))
        Dim n = rd.FieldCount, k(n - 1) As Byte, sz(n - 1) As Integer
        For i = 0 To n - 1
            Dim t = rd.GetFieldType(i), c = i
            Select Case t
                Case GetType(Short), GetType(Integer), GetType(Long)
                    k(i) = &H26 : sz(i) = If(t Is GetType(Short), 2, If(t Is GetType(Integer), 4, 8))
                Case GetType(Boolean) : k(i) = &H68
                Case GetType(Single), GetType(Double) : k(i) = &H6D
                Case GetType(Decimal)
                    k(i) = &H6A
                    sz(i) = rows.Select(Function(r) If(TypeOf r(c) Is Decimal, (Decimal.GetBits(r(c))(3) >> 16) And 255, 0)).DefaultIfEmpty(0).Max()
                Case GetType(DateTime), GetType(DateOnly) : k(i) = &H2A
                Case GetType(Guid) : k(i) = &H24
                Case GetType(Byte()) : k(i) = &HA5
                Case Else
                    ' Every column type not listed above, time values included, is sent as
                    ' nvarchar text converted with the invariant culture, where SQL Server would
                    ' send the column's own type.
                    k(i) = &HE7
                    For Each r In rows
                        If TypeOf r(i) Is TimeOnly Then r(i) = CType(r(i), TimeOnly).ToTimeSpan()
                        If Not TypeOf r(i) Is DBNull Then r(i) = Convert.ToString(r(i), Globalization.CultureInfo.InvariantCulture)
                        If TypeOf r(i) Is String AndAlso CStr(r(i)).Length > 4000 Then sz(i) = 1
                    Next
            End Select
        Next
        B(&H81) : U16(n)
        For i = 0 To n - 1
            I32(0) : U16(&H8 Or If(sc Is Nothing OrElse sc(i).AllowDBNull.GetValueOrDefault(True), 1, 0)) : B(k(i))
            Select Case k(i)
                Case &H26 : B(sz(i))
                Case &H68 : B(1)
                ' Single columns also go out as 8-byte floats, where SQL Server sends a real
                ' column in 4 bytes.
                Case &H6D : B(8)
                ' Precision is always 38, and scale is the largest scale among the returned
                ' values, not the declared precision and scale that SQL Server would report.
                Case &H6A : B(17) : B(38) : B(sz(i))
                Case &H2A : B(7)
                Case &H24 : B(16)
                Case &HA5 : U16(&HFFFF)
                ' All string columns carry the same fixed collation, where SQL Server reports each
                ' column's own.
                Case &HE7 : U16(If(sz(i) = 1, &HFFFF, 8000)) : Raw(Coll)
            End Select
            BVar(rd.GetName(i))
        Next
        If sc IsNot Nothing Then
            Dim tabs = sc.Select(Function(c) c.BaseTableName).Where(Function(x) Not String.IsNullOrEmpty(x)).Distinct().ToList()
            Sized(&HA4, Sub(t)
                            For Each x In tabs
                                t.B(1) : t.U16(x.Length) : t.Raw(Encoding.Unicode.GetBytes(x))
                            Next
                        End Sub)
            Sized(&HA5, Sub(t)
                            For i = 0 To n - 1
                                Dim c = sc(i), tn = tabs.IndexOf(c.BaseTableName) + 1
                                Dim diff = tn > 0 AndAlso c.BaseColumnName IsNot Nothing AndAlso c.BaseColumnName <> c.ColumnName
                                t.B(i + 1) : t.B(tn) : t.B(If(tn = 0, 4, 0) Or If(c.IsKey.GetValueOrDefault(), 8, 0) Or If(diff, &H20, 0))
                                If diff Then t.BVar(c.BaseColumnName)
                            Next
                        End Sub)
        End If
        For Each r In rows
            B(&HD1)
            For i = 0 To n - 1
                Value(k(i), sz(i), r(i))
            Next
        Next
    End Sub

    Sub Value(k As Byte, sz As Integer, v As Object)
        Dim nul = v Is Nothing OrElse TypeOf v Is DBNull
        If k = &HA5 Then Plp(If(nul, Nothing, CType(v, Byte()))) : Return
        If k = &HE7 Then
            Dim x = If(nul, Nothing, Encoding.Unicode.GetBytes(CStr(v)))
            If sz = 1 Then Plp(x) : Return
            If nul Then U16(&HFFFF) : Return
            U16(x.Length) : Raw(x) : Return
        End If
        If nul Then B(0) : Return
        Select Case k
            Case &H26
                B(sz)
                Raw(BitConverter.GetBytes(CLng(v)).Take(sz).ToArray())
            Case &H68 : B(1) : B(If(CBool(v), 1, 0))
            Case &H6D : B(8) : Raw(BitConverter.GetBytes(CDbl(v)))
            Case &H6A
                Dim d = CDec(v), bits = Decimal.GetBits(d), m(12) As Byte
                For j = 0 To 2
                    BitConverter.GetBytes(bits(j)).CopyTo(m, 4 * j)
                Next
                Dim x = (New Numerics.BigInteger(m) * Numerics.BigInteger.Pow(10, sz - ((bits(3) >> 16) And 255))).ToByteArray(), y(15) As Byte
                Array.Copy(x, y, Math.Min(16, x.Length))
                B(17) : B(If(d < 0, 0, 1)) : Raw(y)
            Case &H2A
                Dim d = If(TypeOf v Is DateOnly, CType(v, DateOnly).ToDateTime(TimeOnly.MinValue), CDate(v))
                B(8)
                Raw(BitConverter.GetBytes(d.TimeOfDay.Ticks).Take(5).ToArray())
                Raw(BitConverter.GetBytes(CInt(d.Date.Ticks \ TimeSpan.TicksPerDay)).Take(3).ToArray())
            Case &H24 : B(16) : Raw(CType(v, Guid).ToByteArray())
        End Select
    End Sub

    ' Sends the response as packets of at most size bytes.
    Sub Send(s As Stream, size As Integer)
        Dim data = ms.ToArray(), pos = 0, id = 1
        If lastDone >= 0 Then data(lastDone) = CByte(data(lastDone) And &HFE)
        Do
            Dim n = Math.Min(size - 8, data.Length - pos), last = pos + n >= data.Length
            Dim p(n + 7) As Byte
            ' Header bytes 4 and 5 stay 0, as does the window byte, whereas SQL Server fills bytes
            ' 4 and 5 with the session's process ID.
            p(0) = 4 : p(1) = CByte(If(last, 1, 0)) : p(2) = CByte((n + 8) >> 8) : p(3) = CByte((n + 8) And 255) : p(6) = CByte(id And 255)
            Array.Copy(data, pos, p, 8, n)
            s.Write(p, 0, p.Length)
            pos += n : id += 1
            If last Then Exit Do
        Loop
    End Sub
End Class
